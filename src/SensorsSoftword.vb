''' <summary>
''' Converts a binary trace file, with a 128-byte header before each trace, into a temporary file of
''' 4-byte floating-point samples, and publishes the file's dimensions through shared variables.
''' Read_SS_files drives the sequence. It finds a header file beside the data file and takes the
''' trace count, samples per trace, time window and spacing from that text header (ReadAscii) or
''' from the binary trace headers (ReadInfo). It rejects the file when sample width, time window or
''' sample count is still zero. Only then does SS2SP stream the traces out, using counts and offsets
''' the earlier steps left in module fields.
''' </summary>
Module SensorsSoftword
    ''' <summary>
    ''' Samples per trace as stored in the file. Sp_Samples is this count rounded down to a multiple
    ''' of 4 by SampComp, and only that many are written out.
    ''' </summary>
    Public ss_samples As Short
    Dim name_file_hd As String 'Name of 1619 xx.HD file
    Dim name_file_dt1 As String 'Name of 1619 xx.DT1 file
    Public HD_here As Boolean
    ''' <summary>
    ''' Holds one trace's raw samples and is sized to ss_samples elements by whichever reader ran.
    ''' </summary>
    Dim SSArray() As Short
    Public OpenFileRealPath_hd As String ' according hd file name
    ''' <summary>
    ''' Bytes per sample. A value of 1 selects 8-bit samples, and any other nonzero value is handled
    ''' as 16-bit.
    ''' </summary>
    Dim BitsSam As Long
    Public Lcase_file_name As String
    ''' <summary>
    ''' Length in bytes of one trace record, header included, used to step from trace to trace.
    ''' </summary>
    Dim dj As Integer
    Dim FFile As Integer
    Public Sub Read_SS_files()
        Dim FF1 As Integer
        FF1 = FreeFile()

            ' Sp_Size receives the whole data file length before any header is parsed.
            FileOpen(FF1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
            Sp_Size = LOF(FF1)
  
            FileClose(FF1)
        SP_System = 12 'GPR SW dt1
            Dim pat_fn As String
            pat_fn = My.Computer.FileSystem.GetParentPath((OpenFileRealPath)) 'parent dir
            name_file_dt1 = LCase(My.Computer.FileSystem.GetName(OpenFileRealPath))
            name_file_hd = name_file_dt1.Replace("dt1", "hd")
            ' Companion returns the real-cased path when a case-insensitive match exists, so the
            ' existence test below also works on case-sensitive file systems.
            Lcase_file_name = Companion(pat_fn, name_file_hd)
            OpenFileRealPath_hd = Lcase_file_name
        ' The HD header is looked for beside the data file, under the name with "dt1" replaced by
        ' "hd", in any case.
        If IO.File.Exists(OpenFileRealPath_hd) = True Then
            HD_here = True
        Else
            HD_here = False
        End If
        ' These are reset so that the corruption check below catches any value the chosen reader
        ' failed to supply.
        Sp_Samples = 0
        Dim samB As Single
        BitsSam = 0
        Time_Range = 0
        If HD_here Then

            ReadAscii()
            FileOpen(FF1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
            ' Binary FileGet positions are 1-based, so this reads the 4-byte Single at bytes 21 to
            ' 24 of the first trace header. It replaces any width ReadAscii derived from the
            ' elevation line.
            FileGet(FF1, samB, 21)
            BitsSam = samB
            If BitsSam = 1 Then

                ' MaxB_y and min_y are set to half the sample range: 128 for 8-bit and 32768 for
                ' 16-bit.
                MaxB_y = 128
                min_y = 128
                Sp_bits = 8
            Else
                MaxB_y = 32768
                min_y = 32768
                Sp_bits = 16
            End If
            FileClose(FF1)
        Else
            ' Without a header file, every dimension comes from the binary trace headers.
            ReadInfo()
        End If
        ' A zero in any of these would give empty traces or a zero trace length, so the file is
        ' refused and MyTmpFile is cleared before any conversion starts.
        If BitsSam = 0 Or Time_Range = 0 Or Sp_Samples = 0 Then
            MsgBox("File corrupted!", vbCritical, "PelmeLin®")
            NotCorrupted = False 'file is corrupted
            MyTmpFile = "" 'corupted file
            Exit Sub
        End If
        DConst = 6
        Sp_Ch_N = 1
        SS2SP()


    End Sub

    Private Sub ReadInfo()
        Dim sg As Single
        Dim FN1, FileLen As Long
        Dim FF1 As Integer
            FF1 = FreeFile()
            FileOpen(FF1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
            FileLen = LOF(FF1)
            ' Bytes 9 to 12 of the first trace header hold the samples per trace as a Single,
            ' which is rounded into a Short.
            FileGet(FF1, sg, 9)
            ss_samples = sg
            ReDim SSArray(ss_samples - 1)
            SampComp()
            ' Bytes 33 to 36 hold the time window, and bytes 21 to 24 hold the sample width.
            FileGet(FF1, sg, 33)
            Time_Range = sg
            FileGet(FF1, sg, 21)
            BitsSam = sg
            If BitsSam = 1 Then
                MaxB_y = 128
                min_y = 128
            Else
                MaxB_y = 32768
                min_y = 32768
            End If
            ' Each trace record is a 128-byte header followed by the samples at BitsSam bytes
            ' each, e.g. 500 samples at 2 bytes give 500*2+128 = 1128 bytes per trace. Only whole
            ' traces count.
            dj = ss_samples * BitsSam + 128
            ' Integer division drops any trailing partial trace, e.g. 112900 bytes \ 1128 gives
            ' 100 scans.
            Sp_Amount = FileLen \ dj 'scans
            ' Points at byte 5 of the last trace header. With dj = 1128 and 100 traces this is
            ' 1128*99+5 = 111677.
            FN1 = dj * (Sp_Amount - 1) + 5
            FileGet(FF1, sg, FN1)
            Dim Tr_R As Long
            Tr_R = sg
            ' Scan count divided by the rounded value from the last header, e.g. 100 traces and a
            ' value of 50 give 2.
            SP_ScansMeter = Sp_Amount / Tr_R
            Sp_bits = 16
            DConst = 6
            Sp_Ch_N = 1
            FileClose(FF1)
    End Sub
    ''' <summary>
    ''' Rounds the sample count down to a multiple of 4 and keeps exact multiples unchanged, e.g.
    ''' 503 gives Fix(125.75)*4 = 500.
    ''' </summary>
    Private Sub SampComp()
        If ss_samples / 4 = Fix(ss_samples / 4) Then
            Sp_Samples = ss_samples
        End If
        If (ss_samples / 4 <> Fix(ss_samples / 4)) Then
            Dim ssa As Short
            ssa = Fix(ss_samples / 4)
            Sp_Samples = ssa * 4
        End If
    End Sub

    ''' <summary>
    ''' Opens MyTmpFile and overwrites its first byte with &amp;HFF. Any error only closes the file
    ''' number.
    ''' </summary>
    Private Sub GetNumer()

        Dim Bytee1 As Byte : Dim myEx As Exception
        Bytee1 = &HFF ' МАГ СЕГМЕНТА XX
        Try
            FFile = FreeFile() + 10
            FileOpen(FFile, MyTmpFile, OpenMode.Binary)
            FilePut(FFile, Bytee1, 1)
            FileClose(FFile)
        Catch myEx
            FileClose(FFile)
        End Try
    End Sub

    Private Sub SS2SP()
        Dim p As Long
        On Error GoTo Err_
        With MDIParent1.PrBar
            .Minimum = 0
            ' The bar runs from 1 to Sp_Amount and is advanced to i+1 for each trace.
            .Maximum = Sp_Amount + 1
            .Value = 1
            .Visible = True
        End With
        MDIParent1.SpAm.Text = "Amount of scans :" & Sp_Amount
        MDIParent1.MaAm.Text = "Amount of markers :" & SP_MarkerAm
        MDIParent1.FileNa.Text = My.Computer.FileSystem.GetName(OpenFileName)
        Dim s, FN1 As Long
        Dim i, j As Long
        Dim SSBytes(ss_samples - 1) As Byte
        Dim FF1 As Integer
        FF1 = FreeFile()
        FileOpen(FF1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        myFileStream = System.IO.File.OpenWrite(MyTmpFile)

        s = 1
        ' Recomputed here because the header-file path never sets dj.
        dj = ss_samples * BitsSam + 128
        For i = 0 To Sp_Amount - 1
            Application.DoEvents()
            ' A stop request leaves the loop early. NotCorrupted is then not set to True at the
            ' end.
            If StopLoad Then Exit For
            MDIParent1.PrBar.Value = i + 1
            ' StartByte 129 is the first byte after the 128-byte header of trace 0, e.g. trace 2
            ' with dj = 1128 starts at 129+2256 = 2385.
            FN1 = StartByte + dj * i
            ' FileGet fills all ss_samples values of SSArray, and only the first Sp_Samples are
            ' copied out below. One-byte samples are centred on 128.
            If BitsSam = 1 Then
                ' Reads ss_samples bytes into SSBytes. Subtracting 128 centres the byte values on
                ' zero in the Short array.
                FileGet(FF1, SSBytes, FN1)
                For j = 0 To ss_samples - 1
                    SSArray(j) = SSBytes(j) - 128
                Next j
            Else
                ' Reads ss_samples 16-bit values straight into SSArray.
                FileGet(FF1, SSArray, FN1)
            End If

            ReDim GeoDataArray(Sp_Samples)
            For j = 0 To Sp_Samples - 1
                Dim mys As Single
                mys = SSArray(j)
                GeoDataArray(j) = mys
            Next j

            For j = 0 To Sp_Samples - 1
                Dim sg As Single
                sg = GeoDataArray(j)
                ' Each sample is written as the 4 bytes BitConverter gives for a Single, in the
                ' platform's byte order.
                bytMCONVAL = BitConverter.GetBytes(sg)
                lngLoop = 0
                Do
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                    lngLoop = lngLoop + 1
                Loop Until lngLoop > 3
            Next j


            ' Four zero Singles end every trace, so each output trace is (Sp_Samples+4)*4 bytes,
            ' e.g. 500 samples give 2016 bytes.
            For j = 0 To 3
                Dim sg As Single
                sg = 0
                bytMCONVAL = BitConverter.GetBytes(sg)
                lngLoop = 0
                Do
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                    lngLoop = lngLoop + 1
                Loop Until lngLoop > 3
            Next j

        Next i

        MDIParent1.PrBar.Visible = False
        FileClose(FF1)
        myFileStream.Close()
        If StopLoad = False Then NotCorrupted = True
        Exit Sub
' Any runtime error in reading or writing lands here, marks the file corrupted, clears MyTmpFile
' and closes both files.
Err_:
        MsgBox("File corrupted!", vbCritical, "PelmeLin®")
        NotCorrupted = False
        MyTmpFile = ""
        FileClose(FF1)
        If myFileStream IsNot Nothing Then myFileStream.Close() : myFileStream.Dispose()
    End Sub
    Dim myFileStream As System.IO.FileStream
    ''' <summary>
    ''' StartByte is 1-based and skips the first trace header.
    ''' </summary>
    Dim lngLoop As Long, bytMCONVAL() As Byte, StartByte As Long = 129

    ''' <summary>
    ''' Each block below slides a window the size of a key phrase over every byte offset of the
    ''' header file. A match at offset e means the value is read from 21 bytes later, e.g. e = 100
    ''' gives 121. Up to 11 bytes are read, and the digits before the first non-digit byte are
    ''' stored through Val. If the key is missing, or if all 11 bytes are digits, the target
    ''' variable keeps its previous value.
    ''' </summary>
    Private Sub ReadAscii() ' SS header - Read Line from a file

        Dim Bytee1 As Byte : Dim pp, ps, a, e As Long, acsArray As String : Dim FF1 As Integer
        FF1 = FreeFile()
        FileOpen(FF1, OpenFileRealPath_hd, OpenMode.Binary, OpenAccess.Read)

        a = LOF(FF1)

        Dim line As String = ""
        Dim ddd As String
        ddd = Space(16)
        For e = 1 To a - 10
            FileGet(FF1, ddd, e)
            If ddd = "NUMBER OF TRACES" Then
                ps = e + 21
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        Sp_Amount = Val(line)
                        GoTo GG
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e
GG:     ddd = Space(17)
        line = ""
        For e = 1 To a - 17
            FileGet(FF1, ddd, e)
            If ddd = "NUMBER OF PTS/TRC" Then
                ps = e + 21
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        ' Sizes SSArray and derives Sp_Samples exactly as ReadInfo does.
                        ss_samples = Val(line) : ReDim SSArray(ss_samples - 1)
                        SampComp()
                        GoTo GA
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e
GA:
        ddd = Space(17)
        line = ""
        For e = 1 To a - 17
            FileGet(FF1, ddd, e)
            If ddd = "TOTAL TIME WINDOW" Then
                ps = e + 21
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        Time_Range = Val(line)
                        GoTo GAA
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e
GAA:

        ' Both are Long, so Val's result is rounded to a whole position.
        Dim FRange, IRange As Long
        FRange = 0 : IRange = 0
        ddd = Space(14)
        line = ""
        For e = 1 To a - 14
            FileGet(FF1, ddd, e)
            If ddd = "FINAL POSITION" Then
                ps = e + 21
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        FRange = Val(line) : GoTo GSA
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e
GSA:     ddd = Space(17)
        line = ""
        For e = 1 To a - 17
            FileGet(FF1, ddd, e)
            If ddd = "STARTING POSITION" Then
                ps = e + 21
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        IRange = Val(line)
                        GoTo GSAs
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e

GSAs:   
        ' Traces per unit of distance, e.g. 200 traces from position 0 to 50 give 4. A span that
        ' is zero or negative leaves SP_ScansMeter unchanged.
        If FRange - IRange > 0 Then SP_ScansMeter = (Sp_Amount) / (FRange - IRange)

        Dim elev As Integer
        ddd = Space(30)
        elev = 0
        line = ""
        For e = 1 To a - 30
            FileGet(FF1, ddd, e)
            If ddd = "ELEVATION DATA ENTERED : MAX =" Then
                ps = e + 1
                For pp = ps To ps + 10
                    FileGet(FF1, Bytee1, pp)
                    acsArray = Chr(Bytee1)
                    If acsArray = "" Or IsNumeric(acsArray) = False Then
                        elev = Val(line) : GoTo GB
                    End If
                    line = line & Chr(Bytee1)
                Next pp
                Exit For
            End If
        Next e
' A maximum above 128 selects 2-byte samples, and a zero maximum leaves BitsSam as it was.
GB:     If elev <> 0 Then
            If elev > 128 Then
                BitsSam = 2
                MaxB_y = 32768
                min_y = 32768
            Else
                BitsSam = 1
                MaxB_y = 128
                min_y = 128
            End If
        End If

        FileClose(FF1)

    End Sub

    ''' <summary>
    ''' The file in folder whose name equals name ignoring case, as the file system the readers were
    ''' written for finds it; folder\name when there is none.
    ''' </summary>
    Public Function Companion(ByVal folder As String, ByVal name As String) As String
        ' Only the top level of the folder is searched, and the first case-insensitive match is
        ' returned.
        For Each found As String In IO.Directory.GetFiles(folder)
            If String.Compare(IO.Path.GetFileName(found), name, True) = 0 Then Return found
        Next
        ' The path is still built when nothing matches, so callers must test its existence
        ' themselves, as Read_SS_files does.
        Return folder & "\" & name
    End Function

End Module
