' Loads a scan file that begins with a 1024-byte header and converts its scans for display. Header
' fields are read at fixed 1-based positions into program-wide variables, a packed date and time
' is decoded from the first bytes, and scans are converted into 4-byte Singles in a temporary
' file. Read_dzt_Files drives the sequence, and its order matters because later steps use values
' set by earlier ones, such as BitsSam, Sp_Samples and the filter positions. The first 16-bit word
' selects one of two gain and filter layouts. ReadData_DZT then writes one record per scan, finds
' scans whose marker sample differs from the usual value, and flags them in the first value of
' their record.
Imports System.Drawing.Imaging
Imports System.IO

Module GSII
    ''' <summary>
    ''' Holds the file's first 1026 bytes; index n is the byte at offset n, and YearDay and HourSec
    ''' decode the packed date and time from indexes 32 to 35.
    ''' </summary>
    Dim ByteStream(1025) As Byte
    Public RecMarker As Long = 0 'номер последнего маркера
    ''' <summary>
    ''' One entry per scan, sized by Sp_Amount, so it has one more slot than there are scans; each
    ''' read scan stores its sample 1 here and the trailing slot stays 0.
    ''' </summary>
    Public MarkerArray() As Single
    Public MyPalette As System.Drawing.Imaging.ColorPalette
    Public SampleRate As Single
    Public RG_offset As Long
    Public RG_size As Single
    Public RangeGainIndex As Integer
    Public RGArray() As Single
    Public MetrMark As Single
    Public Array_size As Long
    Public DztDataArray() As Byte 'содержит массив байт данных DZT
    Public Scan_Second As Long  'если больше нуля- то запись в секунду
    Public Unsine_Array() As Integer
    Public WSize As Long
    Public Dzt8Array() As Byte
    Dim SP_DZT_Array() As Long
    Dim NSp_Samp As Long
    Dim Integer1 As Integer
    Dim Integer2 As Integer
    Dim integer3 As Integer
    ''' <summary>
    ''' Bytes per sample, 1 or 2, set by Bits_dzt; Samples_dzt divides by it, so it must be set
    ''' first. For any other bit width it keeps the value from the previous file, which is 0 only
    ''' before the first file.
    ''' </summary>
    Dim BitsSam As Long
    Dim NewRadar As Boolean
    Dim GainPointsPos As Integer
    Dim StPos As Integer
    ''' <summary>
    ''' 1-based positions of the filter fields in the newer layout, computed by GainSir3000 from the
    ''' gain point count and read by LP_HP_3000.
    ''' </summary>
    Dim PosLPIIR As Long
    Dim PosHPIIR As Long
    Public Start_text As Integer
    Public Text_length As Integer

    Dim MyStrComa As String, MyStrRes As String


    Dim FFile As Integer
    ''' <summary>
    ''' Writer for the temporary file, opened in ReadData_DZT and written by Otta2SP and Sex2SP, so
    ''' it must be open while scans are converted.
    ''' </summary>
    Dim myFileStream As System.IO.FileStream
    Dim lngLoop As Long
    ''' <summary>
    ''' Scratch buffer for the four bytes of one Single before they go to the temp file.
    ''' </summary>
    Dim bytMCONVAL() As Byte

    ''' <summary>
    ''' The first Int16 word selects the gain layout: 255 runs the 2000 parsers, 1792 the 3000
    ''' parsers, 2047 hides the gain, and any other value runs no gain parser and leaves
    ''' DontShowGain False.
    ''' </summary>
    Sub Read_dzt_Files()
        Dim ft As Integer
        Dim buf As Int16
        'reads dzt file
        ft = FreeFile()
        FileOpen(ft, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)
        Sp_Size = LOF(ft)
        ' Both reads start at position 1: buf gets the first two bytes as a little-endian Int16,
        ' and ByteStream is filled with 1026 bytes from the start.
        FileGet(ft, buf, 1)
        FileGet(ft, ByteStream, 1)
        FileClose(ft)
        RangeGainIndex = 0
        ReDim RGArray(0)
        ReDim TextString(0)
        SP_System = 10
        ' Order matters here: Bits_dzt must precede Samples_dzt because the scan count divides by
        ' BitsSam, and FFTfor needs Time_Range and Sp_Samples from Range_dzt and Samples_dzt.
        ' ReadData_DZT recomputes Array_size from the new sample count before using it.
        Bits_dzt()
        Samples_dzt()
        Chan_dzt()
        Range_dzt()
        FFTfor()
        Scan_Sec()
        Scan_Meter()
        Meter_Mark()
        Offset()
        DConstant()

        ' YearDay and HourSec only decode ByteStream, which was filled above, so they need no file
        ' access.
        YearDay()
        HourSec()
        ReadText()
        DontShowGain = False
        ' The gain parsers must run before ReadData_DZT, and LP_HP_3000 reads PosLPIIR, which
        ' GainSir3000 sets only when it finds its layout byte.
        If buf = 255 Then
            GainSir2000()
            LP_HP_2000()
        End If

        If buf = 1792 Then
            GainSir3000()
            If DontShowGain = False Then LP_HP_3000()
        End If
        If buf = 2047 Then
            DontShowGain = True
        End If
        ReadData_DZT()
    End Sub

    ''' <summary>
    ''' Like the other header readers below, it opens the file, reads one value at a fixed 1-based
    ''' FileGet position (11 means byte offset 10) and closes it again.
    ''' </summary>
    Private Sub Scan_Sec()
        Dim Single_buf As Single
        Dim MyFile As Integer
        MyFile = 0
        ' reads number of scan per second from dzt files
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Single_buf, 11)
        FileClose(MyFile)
        SP_ScansSecond = Single_buf
    End Sub


    Private Sub Scan_Meter()
        Dim Single_buf As Single
        Dim MyFile As Integer
        MyFile = 0
        ' reads number of scan per meter from dzt files
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Single_buf, 15)
        FileClose(MyFile)
        SP_ScansMeter = Single_buf

    End Sub

    Private Sub Meter_Mark()
        Dim msngBuf As Single
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, msngBuf, 19)
        FileClose(MyFile)
        MetrMark = msngBuf
    End Sub


    Private Sub Offset()
        Dim flt As Single
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, flt, 23)
        FileClose(MyFile)
        Sp_Pos = flt
    End Sub

    ''' <summary>
    ''' The Int16 at position 7 is the sample width in bits; only 8 and 16 set BitsSam and Sp_Start,
    ''' so data start at position 1025, the first byte after the 1024-byte header.
    ''' </summary>
    Private Sub Bits_dzt()
        Dim Byt_buf As Int16
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Byt_buf, 7)
        FileClose(MyFile)
        Sp_bits = Byt_buf
        If Byt_buf = 8 Then
            BitsSam = 1
            Array_size = NSp_Samp - 1 'it for DztDataArray()
            Sp_Start = 1025
        End If
        If Byt_buf = 16 Then
            BitsSam = 2
            Array_size = NSp_Samp * 2 - 1 'it for DztDataArray()
            Sp_Start = 1025
        End If
    End Sub

    Private Sub Samples_dzt()
        Dim Int_buf As Int16
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        FileGet(MyFile, Int_buf, 5)
        FileClose(MyFile)
        Sp_Samples = Int_buf
        NSp_Samp = Sp_Samples

        ' The guard keeps Sp_Amount at 0 for a zero sample count, a BitsSam still at 0, or a file
        ' no larger than its header, which avoids dividing by zero.
        If NSp_Samp > 0 AndAlso BitsSam > 0 AndAlso Sp_Size > 1025 Then
            ' The data follow the 1024-byte header, and only whole scans count. For example, a
            ' file of 1024 + 512 * 2 * 100 bytes with 16-bit samples holds 100 scans.
            Sp_Amount = ((Sp_Size - 1024) \ (NSp_Samp * BitsSam))
        Else
            Sp_Amount = 0
        End If
        ' ReDim with Sp_Amount as upper bound gives Sp_Amount + 1 slots; the marker search in
        ' ReadData_DZT relies on UBound equaling Sp_Amount.
        ReDim MarkerArray(Sp_Amount)
    End Sub

    Private Sub DConstant()
        Dim Singl As Single
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Singl, 55)
        ' DConst receives the Single formatted to one decimal place, so 8.04 becomes "8.0".
        DConst = Format(Singl, "###0.0")
        FileClose(MyFile)
    End Sub

    Private Sub Chan_dzt()
        Dim ByteBuf As Int16
        Dim MyFile As Integer
        MyFile = 0
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, ByteBuf, 53)
        FileClose(MyFile)
        Sp_Ch_N = ByteBuf
    End Sub


    Private Sub Range_dzt()
        Dim Single_buf As Single
        Dim MyFile As Integer
        MyFile = 0
        ' reads number TimeRange from dzt files
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Single_buf, 27)
        FileClose(MyFile)
        Time_Range = Single_buf
    End Sub

    ''' <summary>
    ''' Time_Range is taken as nanoseconds spread over Sp_Samples samples, so HT is seconds per
    ''' sample and Sp_SampleRate its inverse in hertz. For example, 50 ns over 512 samples gives HT
    ''' of about 9.77e-11 s and a rate of about 1.02e10 Hz.
    ''' </summary>
    Private Sub FFTfor()
        Dim HT As Single
        ' calculating sample rate from time range for dzt files
        HT = Time_Range * 0.000000001 / Sp_Samples
        Sp_SampleRate = (1 / HT)

    End Sub

    Private Sub RangeGain()
        Dim buf As Int16
        Dim mtmp As Long
        Dim MyFile As Integer
        MyFile = 0

        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, buf, 41)
        FileClose(MyFile)
        RG_offset = buf

        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, buf, 43)
        FileClose(MyFile)
        RG_size = buf

        mtmp = RG_offset + 1
        If mtmp > 1 Then
            FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
            FileGet(MyFile, buf, mtmp)
            FileClose(MyFile)
            RangeGainIndex = buf ' how many points in gain needed
            ReDim RGArray(RangeGainIndex)
            ReadRangeGain()
        End If
    End Sub

    Private Sub ReadRangeGain()
        Dim MyFile_ As Integer
        Dim f As Single
        Dim mtmp As Long
        Dim mitm As Integer
        MyFile_ = 0
        MyFile_ = FreeFile()

        FileOpen(MyFile_, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        mtmp = RG_offset + 3
        For mitm = 1 To RangeGainIndex
            FileGet(1, f, mtmp)
            RGArray(mitm) = f
            mtmp = mtmp + 4
        Next
        FileClose(MyFile_)

    End Sub

    Private Sub GetNumer()
        Dim ab As Byte = 255

        Try
            FFile = FreeFile() + 10
            FileOpen(FFile, MyTmpFile, OpenMode.Binary)

            FilePut(FFile, ab, 1)
            FileClose(FFile)
        Catch ex As Exception
            FileClose(FFile)
        End Try
    End Sub







    ''' <summary>
    ''' Any runtime error jumps to Error2, which reports a corrupted file and deletes the temp file.
    ''' </summary>
    Public Sub ReadData_DZT()
        ' reads data from DZT files
        Dim Markrs1and2 As Single
        On Error GoTo Error2
        Dim MyFile1, File_out As Integer
        Dim lSPos As Long
        Dim myOffset As Long
        Dim BytesRead As Long
        Dim bufInt16_2 As Single
        Dim OutByte As Long
        Dim cnt As Integer = 0
        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        MDIParent1.SpAm.Text = "Amount of scans :" & CStr(Sp_Amount)
        MDIParent1.MaAm.Text = "Amount of markers :" & CStr(SP_MarkerAm)
        MDIParent1.FileNa.Text = My.Computer.FileSystem.GetName(OpenFileName)

        ' MaxB_y is later written into the first value of each marked scan's record.
        If Sp_bits = 16 Then
            MaxB_y = 32767
            min_y = 32768
        End If
        If Sp_bits = 8 Then
            MaxB_y = 128
            min_y = 128
        End If

        Dim rowIdx As Long
        Dim a As Long
        Dim c As Integer
        Dim MySingle As Single
        Dim GreenImgOut() As Single
        File_out = FreeFile()
        OutByte = 1
        BytesRead = 0
        MyFile1 = FreeFile() 'DZT filenumber
        FileOpen(MyFile1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)

        ' DztDataArray is sized to exactly one scan in bytes, so each FileGet fills one scan, and
        ' myOffset is the byte stride between scans. For 512 16-bit samples the array holds 1024
        ' bytes.
        If Sp_bits = 16 Then
            Array_size = NSp_Samp * 2 - 1
            ReDim DztDataArray(Array_size)
            myOffset = NSp_Samp * BitsSam
        Else
            Array_size = NSp_Samp - 1
            ReDim DztDataArray(Array_size)
            myOffset = NSp_Samp
        End If
        ReDim GeoDataArray(Sp_Samples)
        ' The temp file is written through this stream while scans are converted, then reopened
        ' with FileOpen for the marker pass, so the stream must be closed first.
        myFileStream = System.IO.File.OpenWrite(MyTmpFile)
        ' Reads scans 0 to Sp_Amount - 1. MarkerArray is sized to Sp_Amount, so these indexes stay
        ' in range.
        For rowIdx = 0 To Sp_Amount - 1
            ' DoEvents keeps the window responsive and lets other code set StopLoad between scans;
            ' leaving early keeps later MarkerArray slots at 0.
            System.Windows.Forms.Application.DoEvents()
            If StopLoad = True Then
                Exit For
            End If
            MDIParent1.PrBar.Value = rowIdx + 1
            ' For 512 16-bit samples, scan 3 starts at 1025 + 1024 * 3 = 4097.
            Start_byte = Sp_Start + myOffset * rowIdx

            FileGet(MyFile1, DztDataArray, Start_byte)
            DZT2SP() 'DztDataArray 2 GeoDataArray
            ' The samples are already in the temp file at this point. Zeroing here changes only
            ' GeoDataArray. 8-bit and 16-bit files both carry the marker in sample 1.
            If Sp_bits = 8 Then
                MarkerArray(rowIdx) = GeoDataArray(1)
                GeoDataArray(0) = 0
                GeoDataArray(1) = 0
            Else
                MarkerArray(rowIdx) = GeoDataArray(1)
                GeoDataArray(1) = 0
            End If

            ' Appends four zero Singles after each scan's samples, so every temp record is
            ' (Sp_Samples + 4) * 4 bytes long; the position formulas below depend on that size.
            For x As Integer = 0 To 3
                MySingle = 0
                bytMCONVAL = BitConverter.GetBytes(MySingle)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next
            Next


        Next
        myFileStream.Close()
        FileClose(MyFile1)
        FileOpen(File_out, MyTmpFile, OpenMode.Binary)
        ReDim GreenImgOut(10)
        c = 0
        Dim sngF, sngFe As Single
        Dim Markr1, Markr2 As Int16
        Markr1 = 0
        Markr2 = 0


        ' The search runs only with two or more scans, and scan 0 is never examined.
        If UBound(MarkerArray) > 1 Then
            ' Scans 1 and 2 supply the two candidate ordinary values; when they match, sngFe keeps
            ' its default of 0.
            If MarkerArray(1) = MarkerArray(2) Then sngF = MarkerArray(1)

            If MarkerArray(1) <> MarkerArray(2) Then
                sngF = MarkerArray(1) : sngFe = MarkerArray(2)
            End If


            ' Counts how often each of the two candidate values appears in scans 1 to 10, or to the
            ' last scan of a shorter file. The more frequent one is taken as the ordinary value. If
            ' the counts tie, Markrs1and2 keeps 0.
            For c = 1 To Math.Min(10, UBound(MarkerArray) - 1)
                If MarkerArray(c) = sngF Then Markr1 = Markr1 + 1
                If MarkerArray(c) = sngFe Then Markr2 = Markr2 + 1
            Next

            ' For example, if scans 1 to 10 hold the value 5 nine times and 7 once, Markrs1and2
            ' becomes 5 and every later scan not holding 5 counts as marked.
            If Markr1 > Markr2 Then Markrs1and2 = sngF
            If Markr2 > Markr1 Then Markrs1and2 = sngFe
            ReDim TrMarker(0)
            RecMarker = 0 'number of current marker
            ' Scans 1 to Sp_Amount - 1 are checked, and differing ones go to TrMarker with
            ' RecMarker counting them. Advancing a inside the loop means the scan right after a
            ' recorded one is not examined, so two adjacent differing scans yield one marker.
            For a = 1 To UBound(MarkerArray) - 1
                If MarkerArray(a) <> Markrs1and2 Then
                    ReDim Preserve TrMarker(RecMarker)
                    TrMarker(RecMarker) = a
                    RecMarker = RecMarker + 1
                    a = a + 1
                End If
            Next
        End If
        SP_MarkerAm = RecMarker
        bufInt16_2 = 0
        ' Clears the first value of every scan record; the position is the record index times the
        ' record size, plus 1 for 1-based positions. With 512 samples a record is 2064 bytes and
        ' scan 5 starts at 10321.
        For a = 0 To Sp_Amount - 1
            lSPos = a * ((Sp_Samples + 4) * 4) + 1
            FilePut(File_out, bufInt16_2, lSPos)
        Next
        'PuttingMarkers
        bufInt16_2 = MaxB_y
        ' Marked scans get MaxB_y in that same first slot, overwriting the 0 just written.
        If SP_MarkerAm <> 0 Then
            For c = 0 To SP_MarkerAm - 1

                lSPos = TrMarker(c) * (Sp_Samples + 4) * 4 + 1
                FilePut(File_out, bufInt16_2, lSPos)
            Next
        End If

        MDIParent1.PrBar.Visible = False
        FileClose(File_out)
        ' NotCorrupted is set only for a complete load; a load stopped early leaves it unchanged.
        If StopLoad = False Then
            NotCorrupted = True
        End If
        Exit Sub

' Reached for any runtime error in the procedure, including a bad read position; the temp file is
' deleted and MyTmpFile is set empty.
Error2:
        MsgBox("File corrupted!", MsgBoxStyle.Critical, "PelmeLin®")
        NotCorrupted = False
        If myFileStream IsNot Nothing Then myFileStream.Close()
        FileClose(File_out)
        Kill(MyTmpFile)
        MyTmpFile = ""
        FileClose(File_out)
        FileClose(MyFile1)

    End Sub

    Private Sub ScancSec()
        Dim Single_buf As Single
        Dim MyFile As Integer
        MyFile = 0
        ' reads number of scan per second from dzt files
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, Single_buf, 11)
        FileClose(MyFile)
        SP_ScansSecond = Single_buf
    End Sub


    ''' <summary>
    ''' Exactly one converter runs for 8 or 16 bits; for any other width no samples are written,
    ''' only the zero padding.
    ''' </summary>
    Private Sub DZT2SP()
        'Converting DZT file to GEO file
        If Sp_bits = 8 Then Otta2SP()
        If Sp_bits = 16 Then Sex2SP()
    End Sub

    ''' <summary>
    ''' Shifts each unsigned byte by 128 so that 128 becomes 0 and the range is -128 to 127, writing
    ''' each as a 4-byte Single. Only GeoDataArray(1) is filled here, which is the sample
    ''' ReadData_DZT reads as the marker.
    ''' </summary>
    Private Sub Otta2SP()
        Dim Otta12 As Long
        Dim MySing As Single
        For Otta12 = 0 To Sp_Samples - 1

            MySing = DztDataArray(Otta12) - 128

            bytMCONVAL = BitConverter.GetBytes(MySing)
            For lngLoop = 0 To 3
                myFileStream.WriteByte(bytMCONVAL(lngLoop))
            Next

        Next

        GeoDataArray(1) = DztDataArray(1) - 128
    End Sub

    Dim az, bz As Integer
    Dim numm As Single

    ''' <summary>
    ''' Rebuilds each sample from two little-endian bytes and subtracts 32768 to center it at 0;
    ''' bytes 16 and 129 give 16 + 256 * 129 - 32768 = 272. Stepping by 2 up to Array_size - 1
    ''' visits each of the Sp_Samples byte pairs once.
    ''' </summary>
    Private Sub Sex2SP()
        Dim Sex12, Sex2 As Long
        Sex12 = 0
        For Sex2 = 0 To Array_size - 1 Step 2
            'convert 2 bytes to GeoDataArray
            az = DztDataArray(Sex2)
            bz = DztDataArray(Sex2 + 1)
            numm = (DztDataArray(Sex2) + (256 * DztDataArray(Sex2 + 1))) - 32768
            GeoDataArray(Sex12) = numm
            Sex12 = Sex12 + 1
        Next

        ' saving data to file in single type
        For Sex2 = 0 To Sp_Samples - 1

            ' BitConverter yields the Single's bytes in the machine's byte order.
            bytMCONVAL = BitConverter.GetBytes(GeoDataArray(Sex2))
            For lngLoop = 0 To 3
                myFileStream.WriteByte(bytMCONVAL(lngLoop))
            Next

        Next

    End Sub

    ''' <summary>
    ''' Newer header layout: a byte of 59 at position 129 confirms it, the point count sits at 130
    ''' and points start at 132, 4 bytes each. Any other byte sets DontShowGain, so Read_dzt_Files
    ''' skips LP_HP_3000.
    ''' </summary>
    Private Sub GainSir3000()
        Dim flt2 As Single, int8 As Byte
        Dim Gain_List As Integer
        Dim Lth As Long
        Dim MyFile As Integer
        Dim bytB As Byte  'only one marker 0x3b=59
        Dim intGainData As Integer

        intGainData = 0
        RangeGainIndex = 0
        RG_offset = 0
        ReDim RGArray(0)
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, bytB, 129) ' 0x3b

        If bytB = 59 Then

            RG_offset = 132 'byte where gain is starting
            GainPointsPos = 130
            FileGet(MyFile, int8, GainPointsPos) 'reads amount of points in gain
            AmountPoins = int8
            Lth = RG_offset
            If AmountPoins > 10 Then
                FileClose(MyFile)
                Exit Sub

            End If
            For Gain_List = 1 To AmountPoins
                FileGet(MyFile, flt2, Lth) ' gain point from File
                ReDim Preserve RGArray(Gain_List)
                RGArray(Gain_List) = flt2
                Lth = Lth + 4
            Next

            RangeGainIndex = UBound(RGArray)

            ' The low-pass field sits 8 bytes past the last gain point and the high-pass field 6
            ' after it; with 5 points they are at 152 and 158.
            PosLPIIR = AmountPoins * 4 + 132 + 8
            PosHPIIR = PosLPIIR + 6
        End If
        If bytB <> 59 Then DontShowGain = True
        FileClose(MyFile)
    End Sub


    ''' <summary>
    ''' Older layout: the count is at position 129 and points start at 131, so with 3 points the
    ''' values come from 131, 135 and 139. RangeGainIndex ends equal to the count because RGArray
    ''' grows by one slot per point.
    ''' </summary>
    Private Sub GainSir2000()

        Dim Gain_List As Integer
        Dim flt0 As Single, int8 As Byte
        Dim Lth As Long
        Dim MyFile As Integer
        Dim intGainData As Integer
        intGainData = 0
        RangeGainIndex = 0
        RG_offset = 0
        ReDim RGArray(0)
        MyFile = FreeFile()

        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        'start computing the gain
        RG_offset = 131 'byte where gain is starting
        GainPointsPos = 129
        FileGet(MyFile, int8, GainPointsPos) 'reads amount of points in gain
        AmountPoins = int8
        If AmountPoins > 10 Then
            FileClose(MyFile)
            Exit Sub
        End If
        Lth = RG_offset
        For Gain_List = 1 To AmountPoins
            FileGet(MyFile, flt0, Lth) ' gain point from File
            ReDim Preserve RGArray(Gain_List)
            RGArray(Gain_List) = flt0
            Lth = Lth + 4
        Next
        RangeGainIndex = UBound(RGArray)
        FileClose(MyFile)
    End Sub


    ''' <summary>
    ''' A stored value v becomes the frequency F1 / (rngd * v / smp); with range 50, 512 samples and
    ''' v 10.24 the divisor is 1 and LP_fr equals F1. The Int16 269 marks an absent field: at the
    ''' high-pass position it gives HP_fr 0, and the probes at PosHPIIR + 4 and + 9 choose one of
    ''' three positions for the stacking value.
    ''' </summary>
    Private Sub LP_HP_3000()
        Dim lhbuf16 As Int16, bufsng As Single
        Dim i16 As Int16
        Dim Mplace, PosLP As Int16
        Dim freq1, freq2 As Single
        Dim F1 As Single = 159.1547
        Dim MyFile As Integer
        Dim BuBB As Boolean
        On Error GoTo Error2
        BuBB = False
        Dim TwoHigh As Boolean
        TwoHigh = False
        Dim smp As Short = Sp_Samples
        ' rngd holds Time_Range rounded to an Integer and smp holds the sample count as a Short,
        ' so the frequency divisor uses whole numbers.
        Dim rngd As Integer = Time_Range
        PosLP = PosLPIIR

        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        FileGet(MyFile, bufsng, PosLP)
        FileClose(MyFile)
        freq1 = (rngd * bufsng) / smp
        LP_fr = F1 / freq1
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        PosLP = PosLPIIR + 6 'HPIIR = LPIIR + 6
        FileGet(MyFile, lhbuf16, PosLP)
        If lhbuf16 <> 269 Then
            FileGet(MyFile, bufsng, PosLP)
            freq2 = (rngd * bufsng) / smp
            HP_fr = F1 / freq2
        End If
        If lhbuf16 = 269 Then HP_fr = 0
        PosLP = PosHPIIR + 4
        FileGet(MyFile, i16, PosLP)
        If i16 = 269 Then  'the values in the gain not avaible means resT=0
            StPos = PosHPIIR + 6
        Else
            TwoHigh = True
            PosLP = PosHPIIR + 9
            FileGet(MyFile, i16, PosLP)

            If i16 = 269 Then  'the values in the gainavaible means resT=3
                StPos = PosLP + 2
            Else
                BuBB = True
                PosLP = PosHPIIR + 14
                FileGet(MyFile, i16, PosLP)
                StPos = PosLP + 2
            End If

        End If
        FileGet(MyFile, bufsng, StPos)
        Stacking = bufsng
        For Mplace = 132 To 132 + 18
            FileGet(MyFile, bufsng, Mplace)
        Next
' Normal flow also falls through into this label, so the file is closed on both success and error.
Error2:
        FileClose(MyFile)
    End Sub
    ''' <summary>
    ''' Older layout: the low-pass, high-pass and stacking Singles start 2 bytes after the end of
    ''' the gain points and lie 6 bytes apart; with 3 points they are at 145, 151 and 157.
    ''' </summary>
    Private Sub LP_HP_2000()
        Dim i8 As Long
        Dim MyFile As Integer
        MyFile = FreeFile()
        FileOpen(MyFile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Dim sbuf As Single
        Dim PositionXbytes As Long
        PositionXbytes = AmountPoins * 4 + 131 + 2
        FileGet(MyFile, sbuf, PositionXbytes)
        LP_fr = sbuf
        PositionXbytes = PositionXbytes + 6
        FileGet(MyFile, sbuf, PositionXbytes)
        HP_fr = sbuf
        i8 = PositionXbytes + 6
        FileGet(MyFile, sbuf, i8)
        Stacking = sbuf
        FileClose(MyFile)
    End Sub
    ''' <summary>
    ''' Walks from the rightmost digit, doubling the weight each step, so "1011" gives 1 + 2 + 0 + 8
    ''' = 11. An empty string gives "0", and the sum is returned as a string.
    ''' </summary>
    Private Function calcbin2den(ByVal Bin As String) As String
        '******** ROUTINE: CALCBIN2DEN
        'CONVERTS binary string to decimal
        Dim sum As Integer = 0
        Dim numb As String
        numb = "" '<---- reset number buffer
        Dim i As Integer = 0
        Dim multi As Integer = 1
        Do While i < Len(Bin)
            i = i + 1
            If i > 1 Then multi = multi * 2
            numb = Left(Right(Bin, i), 1) '<-- take 1 digit starting from right
            sum = sum + (multi * CDbl(numb))
        Loop
        calcbin2den = sum
        '******** END ROUTINE CALCBIN2DEN
    End Function

    ''' <summary>
    ''' Repeated division by 2 prepends each remainder, then pad widens the result to 8 digits; "6"
    ''' gives "110" and then "00000110", and 0 gives "00000000". Values above 255 produce more than
    ''' 8 digits, which pad leaves unchanged.
    ''' </summary>
    Private Function calcden2bin(ByVal den As String) As String
        '******** ROUTINE: CALCDEN2BIN
        'Converts a decimal number to a binary string
        Dim bin As String = ""
        ' Integer1 is module-wide and pad also uses it, so here it holds only a temporary
        ' remainder.
        Integer1 = 0 '<--- holds temp value, when value becomes 0, quit looping
        Do While CDbl(den) <> 0 '<----loop until value reaches 0
            Integer1 = CDbl(den) Mod 2 '<----returns remainder of value/2
            den = CLng(den) \ 2 '<---new value is old value divided by 2
            bin = Integer1 & bin '<----remainder is added to end of binary string
        Loop
        bin = pad(bin)
        calcden2bin = bin
        '******** END ROUTINE: CALCDEN2BIN
    End Function

    ''' <summary>
    ''' Prefixes zeros until the string has 8 characters; a string already 8 or longer makes the
    ''' loop run zero times.
    ''' </summary>
    Private Function pad(ByVal binstring As String) As String
        'if length of string less than 8, append '0' value
        Integer1 = 0
        Integer2 = 0
        Integer2 = 8 - Len(binstring)
        For Integer1 = 1 To Integer2
            binstring = "0" & binstring
        Next
        pad = binstring
    End Function

    ''' <summary>
    ''' Bytes 35 and 34 form one 16-bit word, high byte first: 7 bits of years after 1980, 4 bits of
    ''' month and 5 bits of day. For example, bytes 40 and 111 give 0010100 0011 01111, that is the
    ''' year 2000, March, day 15. intDay receives the month field, and a value outside 1 to 12
    ''' leaves MonthM unchanged.
    ''' </summary>
    Public Sub YearDay()
        Dim bin2 As String
        Dim intDay As Object
        bin2 = calcden2bin(CStr(ByteStream(35))) + calcden2bin(CStr(ByteStream(34)))
        YearM = Val(calcbin2den(Mid(bin2, 1, 7))) + 1980
        intDay = calcbin2den(Mid(bin2, 8, 4))
        If intDay = 1 Then MonthM = "January"
        If intDay = 2 Then MonthM = "February"
        If intDay = 3 Then MonthM = "March"
        If intDay = 4 Then MonthM = "April"
        If intDay = 5 Then MonthM = "May"
        If intDay = 6 Then MonthM = "June"
        If intDay = 7 Then MonthM = "July"
        If intDay = 8 Then MonthM = "Augost"
        If intDay = 9 Then MonthM = "September"
        If intDay = 10 Then MonthM = "October"
        If intDay = 11 Then MonthM = "November"
        If intDay = 12 Then MonthM = "December"
        DayM = calcbin2den(Mid(bin2, 12, 5))
    End Sub

    ''' <summary>
    ''' Bytes 33 and 32 form a word of 5 bits of hour, 6 bits of minute and 5 bits of seconds
    ''' halved; bytes 115 and 202 give 01110 011110 01010, that is 14:30:20. Hours below 10 get a
    ''' leading zero, so 7 becomes "07".
    ''' </summary>
    Public Sub HourSec()
        Dim bin2 As String
        Dim MySin As Integer
        bin2 = calcden2bin(CStr(ByteStream(33))) + calcden2bin(CStr(ByteStream(32)))
        MySin = calcbin2den(Mid(bin2, 1, 5))
        If MySin < 10 Then
            HourM = 0 & MySin
        Else : HourM = MySin
        End If
        MinM = calcbin2den(Mid(bin2, 6, 6))
        SekM = Val(calcbin2den(Mid(bin2, 12, 5))) * 2
    End Sub

    ''' <summary>
    ''' The Int16 at 45 is the 0-based start of the header text and the one at 47 its length; a
    ''' start of 0 means no text. Each byte is appended as a character to TextBox1, so TextString
    ''' must hold at least Text_length bytes.
    ''' </summary>
    Private Sub ReadText()
        Dim FileNumber As Integer
        Dim NOfChar As Short
        Dim k As Integer
        FileNumber = FreeFile() 'gives next file number

        FileOpen(FileNumber, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)
        FileGet(FileNumber, NOfChar, 45)
        FileClose(FileNumber)
        Start_text = NOfChar

        If Start_text = 0 Then Exit Sub

        Text_length = 0
        FileOpen(FileNumber, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)
        FileGet(FileNumber, NOfChar, 47)
        FileClose(FileNumber)

        Text_length = NOfChar
        HederTextLen = Text_length
        If Text_length > 0 Then
            ReDim TextString(Text_length)
            FileOpen(FileNumber, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)
            ' The header holds a 0-based offset; FileGet positions are 1-based.
            FileGet(FileNumber, TextString, Start_text + 1)
            FileClose(FileNumber)
        End If

        For k = 0 To Text_length - 1
            MDIParent1.TextBox1.Text = MDIParent1.TextBox1.Text & Chr(TextString(k))
        Next
    End Sub

End Module
