' Reads a MALA recording in three steps. The opened data file supplies only its byte size, and a
' companion .rad text file supplies the header values. The samples are then rewritten as a
' temporary SP-binary file. Read_mala_files locates the .rad file and, only if it exists, runs
' ReadInfo. ReadInfo parses frequency, time range, sample count, the TEXT offset and distance by
' searching for labels, then calls SampComp and Mala2SP in that order. Module fields carry
' malo_samples, MalaArray and the output stream between these steps, and results are stored in
' PublicSettings.
Imports System.IO

Module Mala

    Private name_file_rd As String
    Private name_file_rd3 As String

    Public OpenFileRealPath_rd As String

    ''' <summary>
    ''' One scan's buffer, sized to malo_samples in ReadInfo and refilled for every scan by Mala2SP,
    ''' so Mala2SP relies on ReadInfo having run first.
    ''' </summary>
    Private MalaArray() As Short
    Public Text_mala_start As Short
    Public Text_mala_b As Short

    Private malo_samples As Short
    Private FFile As Integer
    ''' <summary>
    ''' Kept at module level so the Err1 handler in Mala2SP can close it when a read fails part way
    ''' through.
    ''' </summary>
    Private myFileStream As FileStream
    Private lngLoop As Long
    Dim bytMCONVAL() As Byte

    Sub Read_mala_files()
        Dim aaq As Integer
        Dim files_in_folder As String

        aaq = FreeFile()

        ' Sp_Size is the byte length of the opened data file; Mala2SP later divides it into whole
        ' scans.
        FileOpen(aaq, PublicSettings.OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        PublicSettings.Sp_Size = LOF(aaq)
        FileClose(aaq)

        'Makes the rad3 file as rad file the corresponding RAD-FIL to read from!

        files_in_folder = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenFileRealPath)
        ' The .rad is the folder's file of that name in any case. Replace changes every "rd3" in the
        ' lower-cased name, not only the extension.
        name_file_rd3 = LCase(My.Computer.FileSystem.GetName(PublicSettings.OpenFileRealPath))
        name_file_rd = name_file_rd3.Replace("rd3", "rad")
        SensorsSoftword.Lcase_file_name = SensorsSoftword.Companion(files_in_folder, name_file_rd)

        OpenFileRealPath_rd = SensorsSoftword.Lcase_file_name

        ' The header is parsed only on this branch; otherwise NotCorrupted is set False and no
        ' temporary file is written.
        If System.IO.File.Exists(OpenFileRealPath_rd) Then
            PublicSettings.Sp_bits = 16
            ReadInfo()

        Else
            MsgBox("Error during assigning rad-file  " & OpenFileRealPath_rd, MsgBoxStyle.Critical)
            PublicSettings.NotCorrupted = False
            Exit Sub
        End If

    End Sub

    Private Sub ReadInfo()
        Dim filnr As Integer
        Dim file_length As Long

        Dim HexBuffer(10) As Byte
        Dim charspectime As Single

        Dim dataStartPos As Long
        Dim dataStartB As Long
        Dim buffer5(10) As Byte
        Dim i As Long
        Dim Str_Frekvens As String
        Dim byteByte As Byte
        Dim strChSamp As String
        Dim byteCh(5) As Byte
        Dim intNumScans As Long
        Dim Temstring As String
        Dim byteYtaMaska() As Byte

        ReDim byteYtaMaska(10)
        Str_Frekvens = String.Empty
        Temstring = String.Empty
        PublicSettings.SP_System = 11

        filnr = FreeFile()

        FileOpen(filnr, OpenFileRealPath_rd, OpenMode.Binary, OpenAccess.Read)
        file_length = LOF(filnr)

        ' FileGet positions are 1-based and each step reads an 11-byte window; bytes 0 to 2 and 7
        ' to 9 are compared case-insensitively, the last being a colon, so dataStartPos lands just
        ' after that colon.
        For i = 1 To file_length - 10
            FileGet(filnr, HexBuffer, i)
            If (UCase(Chr(HexBuffer(0))) = "F") And (UCase(Chr(HexBuffer(1))) = "R") And (UCase(Chr(HexBuffer(2))) = "E") And (UCase(Chr(HexBuffer(7))) = "C") And (UCase(Chr(HexBuffer(8))) = "Y") And (UCase(Chr(HexBuffer(9))) = ":") Then

                dataStartPos = i + 10
                Exit For
            End If
        Next

        Dim str_freq_msa As String = ""
        ' Val keeps only the leading number of these ten bytes, so any text after the value does
        ' not matter.
        FileGet(filnr, byteYtaMaska, dataStartPos)
        For i = 0 To 9
            str_freq_msa &= Chr(byteYtaMaska(i))
        Next
        charspectime = CSng(Val(str_freq_msa))

        'Looks for the time_range!! Marks that it found something then moves as the trace here is guessed to be enough

        For i = 1 To file_length - 10
            FileGet(filnr, HexBuffer, i)
            ' Only bytes 0, 4 and 9 of the window are compared; the later read starts 11 bytes
            ' past the match, skipping the label and one more byte.
            If (UCase(Chr(HexBuffer(0))) = "T") And (UCase(Chr(HexBuffer(4))) = "W") And (UCase(Chr(HexBuffer(9))) = "W") Then

                Exit For
            End If
        Next

        'looks for the end of the time_range

        dataStartB = i + 11

        'Read data untill char:s between: Reads the space after TWWT:

        Temstring = ""
        FileGet(filnr, buffer5, dataStartB) 'Gets values between 1-5 in the rad-file
        For i = 0 To 9
            Temstring = Temstring & Chr(buffer5(i))
        Next i
        PublicSettings.Time_Range = CSng(Val(Temstring))

        'looks for SPS = samples per scan

        Str_Frekvens = ""
        Dim buffer6(5) As Byte

        ' The sample count comes from fixed byte position 9 rather than from a label search; its
        ' five bytes go through Val.
        FileGet(filnr, buffer6, 9)
        For i = 0 To 4
            Str_Frekvens = Str_Frekvens & Chr(buffer6(i))
        Next i
        malo_samples = Val(Str_Frekvens)

        Dim DatMalo_Samp2 As Integer = CInt(malo_samples - 1)
        ' An upper bound of malo_samples - 1 gives exactly malo_samples Shorts, one scan.
        ReDim MalaArray(DatMalo_Samp2)

        If PublicSettings.Time_Range = 0 Then
            ' Fallback when the header gave no time range, for example 512 samples at frequency
            ' 1000 give 512.
            PublicSettings.Time_Range = (malo_samples / charspectime) * 1000.0
        End If

        Text_mala_start = 0

        'look for TEXT

        ReDim byteYtaMaska(5)
        Text_mala_b = 0
        For i = 11 To file_length - 5
            FileGet(filnr, byteYtaMaska, i)
            If (Chr(byteYtaMaska(0)) = "T") And (Chr(byteYtaMaska(1)) = "E") And (Chr(byteYtaMaska(2)) = "X") And (Chr(byteYtaMaska(3)) = "T") Then
                ' Example: TEXT found at position 100 in a 500-byte file gives Text_mala_start
                ' 105, Text_length 395 and Text_mala_b 100.
                GSII.Text_length = file_length - (i + 5)
                Text_mala_start = i + 5
                Text_mala_b = i
                Exit For
            End If

        Next

        '------------------------- Read DISTANCE ----------------------------

        charspectime = 0
        strChSamp = ""
        ReDim byteCh(11)
        Dim byteChar As String

        For i = 11 To file_length - 11
            FileGet(filnr, byteCh, i)

            ' Byte 8 of the window is not checked, and the outer loop does not stop on a match, so
            ' every match appends more characters to strChSamp.
            If (UCase(Chr(byteCh(0))) = "D") And (UCase(Chr(byteCh(1))) = "I") And (UCase(Chr(byteCh(2))) = "S") And (UCase(Chr(byteCh(3))) = "T") And (UCase(Chr(byteCh(4))) = "A") And (UCase(Chr(byteCh(5))) = "N") And (Chr(byteCh(6)) = "C") And (Chr(byteCh(7)) = "E") And (Chr(byteCh(9)) = "I") And (UCase(Chr(byteCh(10))) = "N") And (UCase(Chr(byteCh(11))) = "T") Then

                ' Collects characters from 18 bytes after the label (its length) until the first O or o.
                For intNumScans = i + 18 To file_length - 11
                    FileGet(filnr, byteByte, intNumScans)
                    byteChar = Chr(byteByte)
                    If UCase(byteChar) = "O" Then
                        Exit For
                    Else
                        strChSamp &= byteChar
                    End If
                Next
            End If
        Next
        charspectime = CSng(Val(strChSamp))
        ' Example: a distance of 0.05 gives 20 scans per meter; with no digits Val gives 0 and the
        ' Single division yields Infinity.
        PublicSettings.SP_ScansMeter = (1 / charspectime)

        FileClose(filnr)

        PublicSettings.MaxB_y = 32767
        PublicSettings.min_y = 32768

        ' SampComp has to run before the next line because Sp_SampleRate uses Sp_Samples;
        ' Time_Range is scaled by 1e-9, so 512 samples over 512 give 1e9.
        SampComp()
        PublicSettings.Sp_SampleRate = (PublicSettings.Sp_Samples / (PublicSettings.Time_Range * 0.000000001))
        Mala2SP()
        PublicSettings.DConst = 6
        PublicSettings.Sp_Ch_N = 1

    End Sub

    Private Sub GetNumer()
        Dim byteOne As Byte = &HFF
        Try
            ' Writes one 0xFF byte at the first position of MyTmpFile; any error is caught, the
            ' file number closed and the exception dropped.
            FFile = FreeFile() + 10
            FileOpen(FFile, (PublicSettings.MyTmpFile), OpenMode.Binary)
            FilePut(FFile, byteOne, 1)
            FileClose(FFile)
        Catch excpError As System.Exception

            FileClose(FFile)
        End Try
    End Sub

    Private Sub Mala2SP() 'convert MALA file to SP-binary


        Dim I_pos As Long = 0
        On Error GoTo Err1
        ' Scans are malo_samples long in the file, and only whole scans count. Example: 1,024,000
        ' bytes with 512 samples give 1000 scans, and the loop below writes all of them.
        PublicSettings.Sp_Amount = (PublicSettings.Sp_Size \ (malo_samples * 2))

        With MDIParent1.PrBar
            .Minimum = 0
            ' Maximum is one above the scan count so Value = i + 1 stays in range up to the last
            ' scan.
            .Maximum = PublicSettings.Sp_Amount + 1
            .Value = 1
            .Visible = True
        End With

        MDIParent1.SpAm.Text = "Amount of scans :" & PublicSettings.Sp_Amount
        MDIParent1.MaAm.Text = "Amount of markers :" & PublicSettings.SP_MarkerAm
        MDIParent1.FileNa.Text = My.Computer.FileSystem.GetName(PublicSettings.OpenFileName) 'filename

        Dim FilN As Integer = FreeFile()
        FileOpen((FilN), PublicSettings.OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Dim SaPo_Mala As Long = 1 'start reading Maladdata

        myFileStream = IO.File.OpenWrite(PublicSettings.MyTmpFile)
        Dim i, j As Long
        Dim SunMala As Single

        For i = 0 To PublicSettings.Sp_Amount - 1
            ' DoEvents lets the UI run so StopLoad can be set during conversion; leaving early
            ' keeps NotCorrupted from being set True.
            Application.DoEvents()
            If PublicSettings.StopLoad = True Then Exit For
            MDIParent1.PrBar.Value = i + 1
            ' Each scan takes malo_samples * 2 bytes and positions are 1-based, so with 512
            ' samples scan 2 (i = 1) starts at 1025.
            SaPo_Mala = (malo_samples * 2 * i) + 1
            FileGet((FilN), MalaArray, SaPo_Mala)

            ' Now to write a simple SP file that make each 4th value to (0 as the malas give zero accuately)
            For j = 0 To PublicSettings.Sp_Samples - 1

                ' Only the first Sp_Samples values are written, dropping up to three trailing
                ' samples removed by SampComp; each Short becomes a 4-byte Single.
                SunMala = MalaArray(j)
                bytMCONVAL = BitConverter.GetBytes((SunMala))
                For lngLoop = 0 To  _
                    3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next

            Next
            ' Four zero Singles follow each scan, so a record is (Sp_Samples + 4) * 4 bytes, 2064
            ' for 512 samples.
            For j = 0 To 3
                SunMala = 0
                bytMCONVAL = BitConverter.GetBytes((SunMala))
                For lngLoop = 0 To  _
                    3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next
            Next
        Next i

        MDIParent1.PrBar.Visible = False
        FileClose(FilN)
        myFileStream.Close()
        If PublicSettings.StopLoad = False Then PublicSettings.NotCorrupted = True
        Exit Sub


Err1:

        ' Besides flagging the load as corrupted, the handler clears MyTmpFile so the partial
        ' output path is not reused.
        MsgBox("File corrupted!", MsgBoxStyle.Critical, "PelmeLin®")
        PublicSettings.NotCorrupted = False

        PublicSettings.MyTmpFile = ""
        FileClose(FilN)
        If myFileStream IsNot Nothing Then myFileStream.Close()

    End Sub
    Private Sub SampComp() 'compresses samples as each 4th sample is 0 (Wierd!)
        ' Sp_Samples becomes malo_samples rounded down to a multiple of 4: 514 gives 512, while
        ' 512 stays 512.
        If malo_samples / 4 = Fix(malo_samples / 4) Then

            PublicSettings.Sp_Samples = malo_samples
        End If

        If malo_samples / 4 <> Fix(malo_samples / 4) Then
            Dim Samp4 As Short = Fix(malo_samples / 4)
            PublicSettings.Sp_Samples = Samp4 * 4
        End If

    End Sub

End Module
