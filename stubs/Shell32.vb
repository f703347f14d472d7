' Stand-in for shell32's ShellExecute, which is not to be had off Windows: it hands the file or
' address to the machine's own opener through Process.Start and answers as ShellExecute does,
' above 32 on success and 32 or less (SE_ERR_NOASSOC, 31) when nothing could open it.
Module Shell32

    Function ShellExecute(ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
        Try
            Dim info As New ProcessStartInfo(lpFile, If(lpParameters, "")) With {.UseShellExecute = True, .Verb = If(lpOperation, "")}
            If lpDirectory IsNot Nothing Then info.WorkingDirectory = lpDirectory
            Process.Start(info)
            Return 33
        Catch ex As Exception
            Return 31
        End Try
    End Function

End Module
