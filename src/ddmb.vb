' Declares the native DD32.DLL entry points and the fixed 512-byte DDMB record they exchange, plus
' a shared DD instance for callers to fill and pass. The DLL reads and writes the record in place
' through ByRef. DD32VB is bound under two names, so it can be called with either a byte array or
' a string as its second argument.
Imports System.Runtime.InteropServices

Module ddmb
    ''' <summary>
    ''' DDMB is a structure, so assigning DD to another variable copies it; calls must pass DD
    ''' itself to see the DLL's changes.
    ''' </summary>
    Public DD As DDMB
    Declare Function GetAlgVars Lib "DD32.DLL" (ByRef Var1 As Integer, ByRef Var2 As Integer, ByRef Var3 As Integer, ByRef Var4 As Integer) As Integer
    Declare Function DD32 Lib "DD32.DLL" (ByRef DD As DDMB) As Integer
    Declare Function DD32VBData Lib "DD32.DLL" Alias "DD32VB" (ByRef DD As DDMB, ByVal Data() As Byte) As Integer
    Declare Function DD32VBString Lib "DD32.DLL" Alias "DD32VB" (ByRef DD As DDMB, ByVal DataString As String) As Integer

    ''' <summary>
    ''' Pack:=1 removes padding between fields and Size:=512 fixes the total size, so the field
    ''' order and widths below must match the DLL's layout byte for byte.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, Size:=512)> Structure DDMB
        Public B1 As Byte
        Public B2 As Byte
        Public B3 As Byte
        Public B4 As Byte
        Public Func As Byte
        Public Rcode As Short
        Public ExtErr1 As Byte
        Public ExtErr2 As Byte
        Public ExtErr3 As Byte
        Public ExtErr4 As Byte
        Public ExtErr5 As Byte
        Public ExtErr6 As Byte
        ''' <summary>
        ''' ByValTStr stores the string inline as SizeConst characters rather than as a pointer,
        ''' which keeps the record layout fixed.
        ''' </summary>
        <VBFixedString(4), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=4)> Public ExtErrRem As String
        Public VersionMaj As Byte
        Public VersionMin As Byte
        Public DongleNumber As UInteger
        Public SDSN As Short
        <VBFixedString(9), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=9)> Public ProductCode As String
        <VBFixedString(13), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=13)> Public ProgramName As String
        Public Execs As UInt16
        Public ExpDay As Byte
        Public ExpMonth As Byte
        Public ExpYear As Short
        Public Feature As Integer
        <VBFixedString(256), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> Public SecureMsg As String
        Public UpdateNumber As Short
        Public Flags As Short
        Public DosTimeMillisecond As Byte
        Public DosTimeSecond As Byte
        Public DosTimeMinute As Byte
        Public DosTimeHour As Byte
        Public Reserved1 As Integer
        Public RWOffset As Short
        Public RWLength As Short
        Public NotUsed As Integer
        Public NetUsers As Short
        Public NetUserData As Integer
        Public Reserved2 As Byte
        Public USB As Integer
        Public Model As Integer
        Public AlgAnswer As Integer
        Public Reserved3 As Integer
        Public Var1 As Integer
        Public Var2 As Integer
        Public Var3 As Integer
        Public Var4 As Integer
        Public AlgNumber As Integer
        Public DataAreaSize As Integer
        <VBFixedString(132), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=132)> Public ResExpand As String
    End Structure
End Module
