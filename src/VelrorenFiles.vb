' Loads a GSF radar file. Read_gsf_Files reads header fields at fixed 1-based byte positions into
' this module and PublicSettings, derives the trace count and sizes GSPArray. It then calls
' ReadMarkers when the header declares markers, and finally GSF_SP, which widens every 16-bit
' trace to Singles in MyTmpFile and stamps the marked traces. SampComp must run before the trace
' count and the array size are computed, because both depend on Sp_Samples. Progress is shown on
' MDIParent1.PrBar, and StopLoad lets the import form cancel the conversion.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO.FileSystem

Module VelrorenFiles


    Public KeyWord As String = "gprs"
    ''' <summary>
    ''' Overwritten by the 4-byte Single at position 5 whenever a GSF file is read.
    ''' </summary>
    Public FormatVertion As Single = 0.1
    Public CreatedTime As String
    Public gprSamples As Short
    Public gprScansMetr As Short
    Public gprScanSecond As Short
    Public gprRange As Single
    Public gprPos As Single
    Public gprHPFilters As Single
    Public gprLPFilters As Single
    Public gprStack As Short
    Public gprDC As Single
    Public gprRangeGainPoints As Byte = 0
    Public gprDist As Single
    Public gprMoude As Byte
    Public GSPArray() As Short
    Public StGain_info As Single
    Public EndGain_info As Single
    Public BGR_info As Short = 0
    Public SystemU As String
    Public MarkerAmount As Integer
    Public TrMarker() As Long
    Public MarkersX() As Long
    ''' <summary>
    ''' A 16-bit word with this value just before a trace's samples flags that trace as marked.
    ''' </summary>
    Public MarkerValue As Short = -32767
    Public TempFileMarkers As String = My.Computer.FileSystem.GetTempFileName
    Private FFile As Integer
    Dim myFileStream As FileStream
    Dim lngLoop As Long
    Dim bytMCONVAL() As Byte
    Public gsf_samples As Integer
    Private WithEvents serialPort As New System.IO.Ports.SerialPort
    Private WithEvents addNewRowButton As New System.Windows.Forms.Button
    Private WithEvents deleteRowButton As New System.Windows.Forms.Button

    Public Sub Read_gsf_Files()
        Dim bytI As Byte
        Dim useFile As String = PublicSettings.OpenFileRealPath
        Dim Iopt As Integer
        ' Bytes 1 to 1499 form the header; trace records start here.
        PublicSettings.Start_byte = 1500
        Iopt = FreeFile()
        Dim Header As String, Prm As String, SNum As String, CrTime As String
        Prm = Space(4)

        ' Pre-sized with spaces, because a binary-mode FileGet into a string reads as many
        ' characters as the string already holds.
        Header = Space(250)
        FileOpen(Iopt, useFile, OpenMode.Binary, OpenAccess.Read)
        PublicSettings.Sp_Size = LOF(Iopt)

        ' GSF data is taken as one channel of 16-bit samples, which matches the Short GSPArray and
        ' the 2-byte-per-sample record stride.
        PublicSettings.Sp_Ch_N = 1
        PublicSettings.Sp_bits = 16

        FileGet(Iopt, Prm, 1, False)

        FileGet(Iopt, FormatVertion, 5) 'frmt ver
        CrTime = Space(20)
        FileGet(Iopt, CrTime, 9, False)
        PublicSettings.GSF_Created = CrTime
        Dim gsf_Par As Short
        FileGet(Iopt, gsf_Par, 30)
        gsf_samples = gsf_Par
        ' Normalizes the raw count from position 30 before anything uses Sp_Samples.
        SampComp()
        FileGet(Iopt, gsf_Par, 32)
        PublicSettings.SP_ScansMeter = gsf_Par
        FileGet(Iopt, gsf_Par, 34)
        PublicSettings.SP_ScansSecond = gsf_Par
        Dim gprPar As Single
        FileGet(Iopt, gprPar, 36)
        PublicSettings.Time_Range = gprPar

        FileGet(Iopt, gprPar, 40)
        gprPos = gprPar
        PublicSettings.Sp_Pos = gprPos
        FileGet(Iopt, gprPar, 48)
        gprDC = gprPar
        PublicSettings.DConst = gprDC

        ' The high-pass value is read from 44 and the low-pass value from 52, after DC at 48, so
        ' the read order does not follow file position.
        FileGet(Iopt, gprPar, 44)
        gprHPFilters = gprPar
        PublicSettings.HP_fr = gprPar
        FileGet(Iopt, gprPar, 52)
        gprLPFilters = gprPar
        PublicSettings.LP_fr = gprPar
        FileGet(Iopt, gsf_Par, 56)
        gprStack = gsf_Par
        PublicSettings.Stacking = gsf_Par
        FileGet(Iopt, bytI, 58)
        ' GSII.RGArray gets index + 1 elements. Element 0 is the start gain from 60, and element 1
        ' is the end gain from 64 only when the count is above 0; a count of 0 keeps just the
        ' start gain.
        gprRangeGainPoints = bytI
        GSII.RangeGainIndex = bytI
        ReDim GSII.RGArray(GSII.RangeGainIndex)
        FileGet(Iopt, StGain_info, 60)
        GSII.RGArray(0) = StGain_info
        FileGet(Iopt, EndGain_info, 64)
        If GSII.RangeGainIndex > 0 Then GSII.RGArray(1) = EndGain_info
        FileGet(Iopt, BGR_info, 69)
        PublicSettings.SPBackGr = BGR_info
        ' This header count only decides whether ReadMarkers runs, since ReadMarkers recounts the
        ' markers from the data.
        FileGet(Iopt, MarkerAmount, 71)
        PublicSettings.SP_MarkerAm = MarkerAmount
        FileGet(Iopt, gprPar, 352)

        PublicSettings.SP_dist = gprPar
        SNum = Space(250)
        FileGet(Iopt, SNum, 100, False) ' System info
        FileGet(Iopt, bytI, 356)
        ' The value at 76 replaces the byte read from 356. Values other than 0, 10 and 11 leave
        ' SystemU as the previous file set it.
        FileGet(Iopt, bytI, 76)

        If bytI = 0 Then
            SystemU = "CobraLocator"
        End If

        If bytI = 10 Then
            SystemU = "from DZT file"
        End If
        If bytI = 11 Then
            SystemU = "from rd3 file"
        End If
        PublicSettings.SP_System = bytI

        FileGet(Iopt, bytI, 78)
        ' A record is Sp_Samples * 2 + 40 bytes from the 1-based Start_byte; e.g. 512 samples in a
        ' 107899-byte file give (107899 - 1500 + 1) \ 1064 = 100 scans. A partial trailing record
        ' is not counted.
        PublicSettings.Sp_Amount = CInt((PublicSettings.Sp_Size - PublicSettings.Start_byte + 1) \ (PublicSettings.Sp_Samples * 2 + 40))
        PublicSettings.MaxB_y = 32767
        PublicSettings.min_y = 32768
        PublicSettings.AmountPoins = 2
        ' The 250 characters from position 100 are shown in the main window's text box.
        FileGet(Iopt, Header, 100, False)

        MDIParent1.TextBox1.Text = Header
        Dim SpCount As Integer
        SpCount = Sp_Samples - 1
        ' Sizing the array to Sp_Samples Shorts makes each array FileGet in GSF_SP read exactly
        ' one trace's samples.
        ReDim GSPArray(0 To SpCount)
        ' Closed here because ReadMarkers and GSF_SP each reopen the file under their own file
        ' numbers.
        FileClose(Iopt)
        If MarkerAmount > 0 Then
            ReadMarkers()
        End If
        GSF_SP()
    End Sub
    Private Sub SampComp()
        ' Rounds the count down to a multiple of 4: 512 stays 512, and 514 gives Fix(128.5) = 128,
        ' so 512.
        If gsf_samples / 4 = Fix(gsf_samples / 4) Then
            Sp_Samples = gsf_samples
        End If
        If gsf_samples / 4 <> Fix(gsf_samples / 4) Then
            Dim NewSample As Short = Fix(gsf_samples / 4)
            Sp_Samples = NewSample * 4
        End If
    End Sub


    Private Sub ReadMarkers()
        Dim I, j As Integer
        Dim ch As Long = 0
        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        Dim until As Long
        I = FreeFile()
        FileOpen(I, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        ' Reset to one element, then grown by one with ReDim Preserve for each marker found.
        ReDim TrMarker(0)
        GSII.RecMarker = 0
        For j = 0 To Sp_Amount - 1
            Application.DoEvents()
            MDIParent1.PrBar.Value = j + 1
            ' 1460 is Start_byte minus 40, so this reads the first word of the 40 bytes just
            ' before trace j's samples; with 512 samples, j = 2 reads at 1460 + 1064 * 2 = 3588.
            until = 1460 + (Sp_Samples * 2 + 40) * j
            Dim Amp As Short
            FileGet(I, Amp, until)
            If Amp = MarkerValue Then
                ReDim Preserve TrMarker(ch)
                ' The marker word before record j marks trace j; GSF_SP multiplies it by the temp
                ' trace stride.
                TrMarker(ch) = j

                GSII.RecMarker = GSII.RecMarker + 1
                ch = ch + 1
            End If
        Next j
        SP_MarkerAm = GSII.RecMarker
        MDIParent1.PrBar.Visible = False
        FileClose(I)
    End Sub
    Private Sub GetNumer()
        Dim ResP As Byte = 255
        Try
            FFile = FreeFile() + 10

            FileOpen(FFile, MyTmpFile, OpenMode.Binary)

            FilePut(FFile, ResP, 1)
            FileClose(FFile)
        Catch ex As Exception
            FileClose(FFile)
        End Try

    End Sub
    Private Sub GSF_SP()
        Dim Ofset As Long
        Dim j As Long = 0
        Dim Corrupted As Boolean = False
        ' Any runtime error while reading or writing jumps to label1, which reports the file as
        ' corrupted.
        On Error GoTo label1

        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        MDIParent1.SpAm.Text = "Amount of scans :" & Sp_Amount
        MDIParent1.MaAm.Text = "Amount of markers :" & SP_MarkerAm
        MDIParent1.FileNa.Text = My.Computer.FileSystem.GetName(OpenFileName)
        Dim I, TraceNum, FileWrite As Integer
        I = FreeFile()
        FileOpen(I, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileWrite = FreeFile()


        myFileStream = System.IO.File.OpenWrite(MyTmpFile)
        TraceNum = 1
        ' 32767 as a Single, written over the first sample of each marked trace.
        Dim BytG As Single = PublicSettings.MaxB_y
        Dim k As Long
        Dim SngTMP As Single


        For j = 0 To Sp_Amount - 1
            Application.DoEvents()
            If StopLoad = True Then Exit For
            MDIParent1.PrBar.Value = j + 1
            Ofset = Start_byte + (Sp_Samples * 2 + 40) * j

            ' Reads Sp_Samples Shorts starting at record j; False reads them with no array
            ' descriptor.
            FileGet(I, GSPArray, Ofset, False)
            For k = 0 To Sp_Samples - 1
                SngTMP = GSPArray(k)
                ' Each sample is widened to a Single and written as its four bytes in
                ' BitConverter's byte order.
                bytMCONVAL = System.BitConverter.GetBytes(SngTMP)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next k
            ' Four zero Singles pad each trace, so a temp trace takes (Sp_Samples + 4) * 4 bytes;
            ' 512 samples give 2064 bytes.
            For k = 0 To 3
                SngTMP = 0.0
                bytMCONVAL = System.BitConverter.GetBytes(SngTMP)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next k
        Next j


        FileClose(I)
        myFileStream.Close()
        If PublicSettings.SP_MarkerAm <> 0 Then
            FileOpen(FileWrite, MyTmpFile, OpenMode.Binary)

            For j = 0 To SP_MarkerAm - 1
                ' Byte position of the marked trace's first Single in the temp file; trace 3 with
                ' 512 samples gives 3 * 2064 + 1 = 6193.
                Ofset = (TrMarker(j) * ((Sp_Samples + 4) * 4)) + 1
                FilePut(FileWrite, BytG, Ofset)

            Next j
            FileClose(FileWrite)

        End If
        MDIParent1.PrBar.Visible = False
        ' A cancelled load leaves NotCorrupted unchanged here; the cancel button has already set
        ' it False.
        If StopLoad <> True Then
            NotCorrupted = True
        End If
        Exit Sub
' Clears MyTmpFile and sets NotCorrupted False, so the partly written temp file is not treated as
' a finished load.
label1:
        MsgBox("File corrupted!", MsgBoxStyle.Critical, "PelmeLin®")
        NotCorrupted = False
        MDIParent1.PrBar.Visible = False
        MyTmpFile = ""
        FileClose(I)
        If myFileStream IsNot Nothing Then myFileStream.Close()
    End Sub

End Module
