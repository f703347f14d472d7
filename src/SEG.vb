Option Strict Off
Option Explicit On

Imports System.IO


Module SEG
    ''' <summary>
    ''' Set by DoFormat1 and DoFormat1_rev from a 4-byte integer in the last trace's header, and
    ''' used to derive SP_ScansMeter as traces per distance unit.
    ''' </summary>
    Public SegDistance As Single
    ''' <summary>
    ''' Next slot of GeoDataArray to fill; the decode loops reset it for each trace and BAToSingle
    ''' advances it, so both must share this field.
    ''' </summary>
    Dim ShInd As Long
    ''' <summary>
    ''' Four adjacent 8-bit sections of a BitVector32: Se1 covers the lowest byte, and each
    ''' following section sits directly above the one passed as its predecessor.
    ''' </summary>
    Private Se1 As System.Collections.Specialized.BitVector32.Section = System.Collections.Specialized.BitVector32.CreateSection(255)
    Private Se2 As System.Collections.Specialized.BitVector32.Section = System.Collections.Specialized.BitVector32.CreateSection(255, Se1)
    Private Se3 As System.Collections.Specialized.BitVector32.Section = System.Collections.Specialized.BitVector32.CreateSection(255, Se2)
    Private Se4 As System.Collections.Specialized.BitVector32.Section = System.Collections.Specialized.BitVector32.CreateSection(255, Se3)

    Dim MaxSig As Double 'getting a max signal amplitude from SEGY formats
    Dim MinSig As Double 'getting a min signal amplitude from SEGY formats
    ''' <summary>
    ''' Offset of the current 4-byte group inside SingByte; IBM_convertor and ieee745_convertor read
    ''' bytes ByteIndex to ByteIndex+3.
    ''' </summary>
    Dim ByteIndex As Long
    ''' <summary>
    ''' Output stream over MyTmpFile used by DoFormat1, DoFormat1_rev, DoFormat5 and DoFormat3_rev;
    ''' each closes it after its trace loop.
    ''' </summary>
    Dim myFileStream As System.IO.FileStream
    Private lngLoop As Long
    ''' <summary>
    ''' Holds the BitConverter bytes of one Single, in machine order, before they are written one at
    ''' a time.
    ''' </summary>
    Private bytMCONVAL As Byte()

    Dim ByteArray(3) As Byte    'byte array to receive conversion from IBM
    Dim BitArray(7) As Short
    Dim BinArray(31) As Integer 'array to receive configured bits 
    ''' <summary>
    ''' Weights for the 24 fraction bits: entry k holds 2^-(k+1). IBM_convertor relies on the caller
    ''' having filled it.
    ''' </summary>
    Dim MantissaArray(23) As Single

    ''' <summary>
    ''' Measurement-system code from the binary header, kept to 1 or 2; OpenSEGY_File maps 1 to
    ''' Un_dp 0 and anything else to 2.
    ''' </summary>
    Dim Measuarement As Short
    Dim Int_3_Array() As Integer, Int_S_Array() As Single

    ''' <summary>
    ''' SomeVariable is the hex text handed to Hex2Dec; strFileName records the path being imported.
    ''' </summary>
    Dim SomeVariable As String, strFileName As String
    ''' <summary>
    ''' Samples is the per-trace sample count from the header and sets the stride through the
    ''' source; DataFormat is the format code after byte-order detection.
    ''' </summary>
    Dim TakeBytes() As Byte, HexString As String, Samples As Long, DataFormat As Integer
    ''' <summary>
    ''' SegSamRange is the raw sample interval. SingByte holds one trace in big-endian float layout
    ''' for the converters, and SingByte1 holds the raw bytes in DoFormat1.
    ''' </summary>
    Dim SegSamRange As Single, SingByte() As Byte, SingByte1() As Byte, DataArray() As Single
    Dim Fraction As Double, max As Double, binStr As String
    ''' <summary>
    ''' a1 is the byte most recently read by FileGet and is the input to Dec2Hex. StartByte is the
    ''' 1-based position 3841, past the 3600-byte file header and the first 240-byte trace header.
    ''' </summary>
    Dim TraceAmount As Long, StartByte As Long, NSp_Samp As Long, a1 As Byte, a2 As Byte
    ''' <summary>
    ''' ResString is the two-digit output of Dec2Hex, and SomResul is the numeric output of Hex2Dec.
    ''' </summary>
    Dim ResString As String, SomResul As Single, SingArray() As Single
    ''' <summary>
    ''' File-wide extremes from the 16-bit readers. OpenSEGY_File resets both to 0.0, so the range
    ''' recorded there always includes zero.
    ''' </summary>
    Dim FilesMax As Single
    Dim FilesMin As Single
    ''' <summary>
    ''' Header sample count given to SampComp, which derives Sp_Samples from it.
    ''' </summary>
    Public sys_samples As Short
    ''' <summary>
    ''' SingInt receives one trace of 16-bit samples via FileGet.
    ''' </summary>
    Dim SingInt() As Short, SingDoub() As Single

    ''' <summary>
    ''' Entry point for a SEG-Y file at OpenFileRealPath: stores its byte length in Sp_Size, which
    ''' the later trace-count and end-of-file checks depend on, then parses and converts through
    ''' GetInfo.
    ''' </summary>
    Sub OpenSEGY_File()

        strFileName = OpenFileRealPath
        Dim F As Integer = FreeFile()
        FileOpen(F, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Sp_Size = LOF(F)
        FileClose(F)
        ' Reset before reading so that ranges from an earlier file do not carry over.
        FilesMax = 0.0
        FilesMin = 0.0

        GetInfo()
        ' Measurement code 1 gives Un_dp 0; code 2 gives Un_dp 2.
        If Measuarement = 1 Then
            Un_dp = 0
        Else
            Un_dp = 2
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Same setup as OpenSEGY_File but hands off to DoLitva, which takes the sample count and
    ''' interval from the first trace header. Only FilesMax is reset here; FilesMin keeps its
    ''' previous value.
    ''' </summary>
    Sub OpenRadsys()

        Dim F As Integer = FreeFile()
        strFileName = OpenFileRealPath
        FileOpen(F, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Sp_Size = LOF(F)
        FileClose(F)
        FilesMax = 0.0
        DoLitva()

    End Sub

    ''' <summary>
    ''' Reads the header fields, decides the byte order, sets Sp_Samples, Sp_SampleRate, Time_Range,
    ''' Sp_Amount and DConst, then dispatches to the matching trace reader. Each single-byte read
    ''' uses a 1-based position, written as offset + 1.
    ''' </summary>
    Private Sub GetInfo()

        Dim OneByte As Short, B(1) As Byte, B1(10) As Byte, inx As Integer
        Dim Dat_format As Integer
        Dim Flag As Boolean = True
        Dim TempString As String
        inx = FreeFile()
        FileOpen(inx, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        ' Reads a 16-bit value at 0-based offset 3254 in machine byte order; only 1 and 2 are
        ' accepted, and anything else becomes 1.
        FileGet(inx, OneByte, 0 + 3254 + 1) 'get the measurement units
        If OneByte = 1 Or OneByte = 2 Then
            Measuarement = OneByte
        Else
            Measuarement = 1 'default to metric
        End If

        ' First reads the format code at offsets 3224-3225 as little-endian, with byte 3225
        ' supplying the high hex digits. Example: bytes 00 01 give hex 0100, which is 256.
        TempString = ""
        FileGet(inx, a1, 0 + 3225 + 1)
        Dec2Hex() 'need to keep BigEndian n LittleEndian here
        TempString = ResString
        FileGet(inx, a1, 0 + 3224 + 1)

        Dec2Hex()
        TempString = TempString + ResString
        SomeVariable = TempString
        Hex2Dec()
        Dat_format = SomResul
        DataFormat = Dat_format

        ' A little-endian reading above 8 is taken to mean the file is big-endian. In the example,
        ' 00 01 gave 256; re-reading with 3224 first yields 0001, format 1. A small little-endian
        ' code goes to the Else branch.
        If DataFormat > 8 Then
            TempString = ""
            FileGet(inx, a1, 0 + 3224 + 1)
            Dec2Hex()
            TempString = ResString
            FileGet(inx, a1, 0 + 3225 + 1)

            Dec2Hex()
            TempString = TempString + ResString
            SomeVariable = TempString
            Hex2Dec()
            Dat_format = SomResul
            DataFormat = Dat_format


            ' Samples per trace from offsets 3220-3221, high byte first.
            TempString = ""
            SomResul = 0
            FileGet(inx, a1, 0 + 3220 + 1)
            Dec2Hex()
            TempString = ResString
            FileGet(inx, a1, 0 + 3221 + 1)

            Dec2Hex()
            TempString = TempString + ResString
            SomeVariable = TempString
            Hex2Dec()
            Samples = SomResul

            Sp_Samples = Samples

            TempString = ""
            SomResul = 0
            ' Sample interval from offsets 3716-3717, which lie 116 bytes into the first trace
            ' header (3600 + 116), high byte first.
            FileGet(inx, a1, 0 + 3716 + 1)
            Dec2Hex()
            TempString = ResString
            FileGet(inx, a1, 0 + 3717 + 1)

            Dec2Hex()
            TempString = TempString + ResString
            SomeVariable = TempString
            Hex2Dec()
            SegSamRange = SomResul

            ' The interval is taken as picoseconds: 100 gives 1 / 1e-10 = 1e10 samples per second.
            Sp_SampleRate = 1 / (SegSamRange * 10 ^ -12)

            ' Record length in nanoseconds: with 512 samples and an interval of 100, 512 * 1e-10 *
            ' 1e9 = 51.2.
            Time_Range = Samples * (1 / Sp_SampleRate) * 10 ^ 9

            FileClose(inx)

            StartByte = 0 + 3600 + 240 + 1

            ' Provisional trace count; Segy2SP_rev and the chosen reader recompute it.
            Sp_Amount = Fix(Sp_Size - 3600 - 240) / ((Sp_Samples) + 240)
            DConst = 6


            sys_samples = Samples

            ' Rounds Sp_Samples down to a multiple of 4 before the reader runs.
            SampComp()

            Segy2SP_rev()

        Else
            ' Little-endian path: the same fields are read low byte first. Example: 3220 = 00 and
            ' 3221 = 02 join as 0200, which is 512.
            TempString = ""
            SomResul = 0
            FileGet(inx, a1, 0 + 3221 + 1)
            Dec2Hex()
            TempString = ResString
            FileGet(inx, a1, 0 + 3220 + 1)

            Dec2Hex()
            TempString = TempString + ResString
            SomeVariable = TempString
            Hex2Dec()
            Samples = SomResul


            ' Trace size depends on the format: code 3 stores 2 bytes per sample, code 8 stores
            ' one byte, and any other code 4 bytes, with each trace adding a 240-byte header.
            If DataFormat = 3 Then Sp_Amount = Fix(Sp_Size - 3600 - 240) / (Samples * 2 + 240)
            If DataFormat = 8 Then Sp_Amount = Fix(Sp_Size - 3600 - 240) / (Samples + 240)
            If DataFormat <> 3 And DataFormat <> 8 Then Sp_Amount = Fix(Sp_Size - 3600 - 240) / (Samples * 4 + 240)

            TempString = ""
            SomResul = 0
            ' Sample interval from binary-header offsets 3216-3217, low byte first.
            FileGet(inx, a1, 0 + 3217 + 1)
            Dec2Hex()
            TempString = ResString
            FileGet(inx, a1, 0 + 3216 + 1)

            Dec2Hex()
            TempString = TempString + ResString
            SomeVariable = TempString
            Hex2Dec()
            SegSamRange = SomResul

            ' The interval is scaled by 1e-3: 512 samples at 100 give 51.2.
            Time_Range = Samples * SegSamRange * 10 ^ -3

            DConst = 6
            FileClose(inx)

            sys_samples = Samples
            SampComp()
            Sp_bits = 16
            Segy2SP()
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Header parsing used by OpenRadsys. The format code decides the byte order as in GetInfo, but
    ''' after a big-endian result the code is not re-read. Only the 16-bit readers are called:
    ''' DoFormat3_rev for big-endian and DoFormat3 otherwise.
    ''' </summary>
    Private Sub DoLitva()
        Dim inx As Integer, Dat_format As Integer

        inx = FreeFile()
        FileOpen(inx, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        HexString = ""
        FileGet(inx, a1, 0 + 3225 + 1)
        Dec2Hex()

        HexString = ResString
        FileGet(inx, a1, 0 + 3224 + 1)

        Dec2Hex()
        HexString = HexString + ResString

        SomeVariable = HexString
        Hex2Dec()
        Dat_format = SomResul
        DataFormat = Dat_format

        If DataFormat > 8 Then
            HexString = ""
            SomResul = 0
            ' Samples per trace from offsets 3714-3715 in the first trace header (3600 + 114),
            ' high byte first.
            FileGet(inx, a1, 3714 + 1)
            Dec2Hex()
            HexString = ResString
            FileGet(inx, a1, 3715 + 1)

            Dec2Hex()
            HexString = HexString + ResString

            SomeVariable = HexString
            Hex2Dec()
            Samples = SomResul

            Sp_Samples = Samples

            HexString = ""
            SomResul = 0
            ' Interval from offsets 3716-3717, high byte first; the rate and Time_Range follow as
            ' in GetInfo.
            FileGet(inx, a1, 0 + 3716 + 1)
            Dec2Hex()
            HexString = ResString
            FileGet(inx, a1, 0 + 3717 + 1)

            Dec2Hex()
            HexString = HexString + ResString

            SomeVariable = HexString
            Hex2Dec()
            SegSamRange = SomResul

            Sp_SampleRate = 1 / (SegSamRange * 10 ^ -12)

            Time_Range = Samples * (1 / Sp_SampleRate) * 10 ^ 9

            FileClose(inx)

            StartByte = 3840 + 1

            Sp_Amount = Fix(Sp_Size - 3600 - 240) / ((Sp_Samples) + 240)

            sys_samples = Samples
            SampComp()
            DoFormat3_rev()
            DConst = 6

        Else
            ' Little-endian path: the same two trace-header fields, low byte first.
            HexString = ""
            SomResul = 0
            FileGet(inx, a1, 0 + 3715 + 1)
            Dec2Hex()
            HexString = ResString
            FileGet(inx, a1, 0 + 3714 + 1)

            Dec2Hex()
            HexString = HexString + ResString

            SomeVariable = HexString
            Hex2Dec()
            Samples = SomResul

            Sp_Samples = Samples

            HexString = ""
            SomResul = 0
            FileGet(inx, a1, 0 + 3717 + 1)
            Dec2Hex()
            HexString = ResString
            FileGet(inx, a1, 0 + 3716 + 1)

            Dec2Hex()
            HexString = HexString + ResString

            SomeVariable = HexString
            Hex2Dec()
            SegSamRange = SomResul

            Sp_SampleRate = 1 / (SegSamRange * 10 ^ -12)

            Time_Range = Samples * (1 / Sp_SampleRate) * 10 ^ 9

            FileClose(inx)

            StartByte = 3840 + 1

            Sp_Amount = Fix(Sp_Size - 3600 - 240) / ((Sp_Samples) + 240)

            DConst = 6

            sys_samples = Samples

            SampComp()

            DoFormat3()
        End If

    End Sub

    ''' <summary>
    ''' Converts the hex text in SomeVariable to a number in SomResul. An optional &amp;H prefix is
    ''' dropped and the text is left-padded to 8 digits, then split into four bytes and recombined.
    ''' Example: 0105 becomes 00000105, bytes 00 00 01 05, giving 1 * 256 + 5 = 261.
    ''' </summary>
    Private Sub Hex2Dec()
        Dim temp1, temp2 As Long, temp3, temp4 As Integer
        Dim temp6 As String, SomeVariable2 As String

        SomeVariable2 = SomeVariable
        temp6 = SomeVariable2
        If UCase(Left(SomeVariable2, 2)) = "&H" Then temp6 = Mid(SomeVariable2, 3)
        temp6 = Right("0000000" + temp6, 8)
        ' If the text is not valid hex, SomResul keeps its previous value, so callers that clear
        ' it first get 0.
        If IsNumeric("&H" + temp6) Then
            temp3 = CInt("&H" + Right(temp6, 2)) 'lowest order bit
            temp1 = CLng("&H" + Mid(temp6, 5, 2))
            temp4 = CInt("&H" + Mid(temp6, 3, 2))
            temp2 = CLng("&H" + Left(temp6, 2))
            SomResul = (temp2 * 256 + temp4) * 65536.0F + temp1 * 256 + temp3

        End If

    End Sub

    ''' <summary>
    ''' Chooses a reader by format code: 3 is 16-bit integer, 1 (IBM) and 5 (IEEE) go through
    ''' DoFormat1.
    ''' </summary>
    Private Sub Segy2SP()
        ' Any runtime error jumps to the label at the end and leaves the routine without a
        ' message.
        On Error GoTo Segy2SP_Error


        StartByte = 3840 + 1
        DConst = 6
        If DataFormat = 3 Then
            SampComp()
            DoFormat3()

            Exit Sub
        End If

        ' Format 1 skips SampComp here because GetInfo has already run it before calling this
        ' routine.
        If DataFormat = 1 Then

            DoFormat1()

            Exit Sub
        End If

        If DataFormat = 5 Then
            SampComp()
            DoFormat1()
            Exit Sub
        End If

        ' For an unsupported code no reader runs, no trace data is written, and MyTmpFile is
        ' cleared.
        MsgBox("Data format not supported by PelmeLin®!", MsgBoxStyle.Information, "PelmeLin®")

        MyTmpFile = ""

Segy2SP_Error:
    End Sub

    ''' <summary>
    ''' Big-endian dispatch: format 3 goes to DoFormat3_rev, 1 (IBM) to DoFormat1_rev and 5 (IEEE)
    ''' to DoFormat5; any other code shows a message and clears MyTmpFile.
    ''' </summary>
    Private Sub Segy2SP_rev()

        StartByte = 3840 + 1
        ' Provisional count sized for 1-byte samples; each reader chosen below recomputes
        ' Sp_Amount from its own sample size.
        Sp_Amount = (Sp_Size - StartByte) / ((Sp_Samples) + 240)
        If DataFormat = 3 Then
            SampComp()
            DoFormat3_rev()
            Exit Sub
        End If

        If DataFormat = 1 Then
            SampComp()
            DoFormat1_rev()

            Exit Sub
        End If

        If DataFormat = 5 Then
            SampComp()
            DoFormat5()
            Exit Sub
        End If

        MsgBox("Data format not supported by PelmeLin®!", MsgBoxStyle.Information, "PelmeLin®")

        MyTmpFile = ""

    End Sub

    ''' <summary>
    ''' Sets Sp_Samples to sys_samples rounded down to a multiple of 4. Example: 511 / 4 = 127.75
    ''' differs from Fix, which is 127, so Sp_Samples = 508; 512 stays 512. The readers write this
    ''' many values per trace.
    ''' </summary>
    Public Sub SampComp()
        Dim SD As Short
        If sys_samples / 4 = Fix(sys_samples / 4) Then
            Sp_Samples = sys_samples
        End If
        If sys_samples / 4 <> Fix(sys_samples / 4) Then
            SD = Fix(sys_samples / 4)
            Sp_Samples = SD * 4
        End If
    End Sub

    ''' <summary>
    ''' Little-endian 16-bit reader. Each trace's Samples shorts are read in machine order, the
    ''' first Sp_Samples are written as Singles followed by four zero Singles, and the file-wide
    ''' extremes are kept in FilesMax and FilesMin.
    ''' </summary>
    Private Sub DoFormat3()

        ' This local StartByte hides the module field of the same name.
        Dim Seek As Long, PutPos As Long, StartByte As Long
        Dim Inx1 As Integer, Inx2 As Integer, Inx3 As Integer, CheckSpace As Long
        Dim Tmp_Val As Single, K As Long

        StartByte = 3840 + 1

        PutPos = 1
        Dim SampBitSize As Long

        SampBitSize = Samples * 2
        ReDim SingInt(Samples - 1)
        '   got here in short numbers
        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True

        Inx1 = FreeFile()
        FileOpen(Inx1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Inx2 = FreeFile()
        FileOpen(Inx2, MyTmpFile, OpenMode.Binary)

        PutPos = 1

        ' Counts whole traces after the 3600-byte header. With Samples 512 each trace takes 1024 +
        ' 240 bytes, so 12640 bytes past the header give 10.
        Sp_Amount = Fix(Sp_Size - 3600) \ ((Samples * 2) + 240) ' whole traces only

        dlgImportFile.PB.Maximum = Sp_Amount
        dlgImportFile.PB.Value = 0

        SP_ScansMeter = 0
        For K = 0 To Sp_Amount - 1
            Application.DoEvents()
            If StopLoad Then
                Exit For
            End If
            dlgImportFile.PB.Value = (K + 1)

            'Get first trace value as distance in units of actual SG3
            Seek = StartByte + ((SampBitSize + 240) * K) + 81
            FileGet(Inx1, Inx3, Seek)

            MDIParent1.PrBar.Value = K + 1
            ' 1-based position of trace K's samples: 3841 skips the file header and the first
            ' trace header, and each step adds one full trace, meaning its samples plus the next
            ' 240-byte header.
            Seek = StartByte + ((SampBitSize + 240) * K)
            CheckSpace = Seek + (Samples * 2)
            ' Stops at the first trace whose samples would pass the end of the file, and sets
            ' Sp_Amount to the number of traces written.
            If CheckSpace > Sp_Size + 1 Then
                Sp_Amount = K
                Exit For
            End If

            FileGet(Inx1, SingInt, Seek)

            ' Sp_Samples + 4 Singles, so the FilePut below writes a whole record, padding included.
            ReDim GeoDataArray(Sp_Samples + 3)
            For K1 As Long = 0 To Sp_Samples - 1 'pull in the data points
                Tmp_Val = SingInt(K1)

                GeoDataArray(K1) = Tmp_Val

                'Get min and max values filewide
                If Tmp_Val > FilesMax Then
                    FilesMax = Tmp_Val
                End If
                If Tmp_Val < FilesMin Then
                    FilesMin = Tmp_Val
                End If
            Next K1
            ' FilePut writes the array's Singles at PutPos. PutPos then advances by (Sp_Samples +
            ' 4) * 4 bytes, which is 2064 for Sp_Samples 512.
            FilePut(Inx2, GeoDataArray, PutPos)
            PutPos = PutPos + ((Sp_Samples + 4) * 4)
            MDIParent1.PrBar.Value = K
        Next K 'end of the for for the whole file of scan points/samples

        MDIParent1.PrBar.Visible = False


        FileClose(Inx1)
        FileClose(Inx2)

        ' The extremes are truncated to whole numbers for the display range; a maximum of 33000 or
        ' more replaces both limits with 32767.
        MaxB_y = Fix(FilesMax)
        min_y = Fix(FilesMin)
        If MaxB_y >= 33000 Then
            MaxB_y = 32767
            min_y = 32767
        End If

        ' NotCorrupted is set only when the loop was not cancelled.
        If StopLoad = False Then NotCorrupted = True

    End Sub
    ''' <summary>
    ''' Little-endian 4-byte reader for format 1 (IBM float, byte-reversed per value) and format 5
    ''' (IEEE in machine order). Each trace's Samples values are decoded into GeoDataArray, then
    ''' Sp_Samples of them are written as Singles plus four zero Singles. With On Error Resume Next,
    ''' a failing statement is skipped and the loop goes on.
    ''' </summary>
    Private Sub DoFormat1()
        On Error Resume Next
        NotCorrupted = False
        Dim Inx1 As Integer, ShortVal As Short, MyCopyTemp As String, Seek As Long
        Dim Inx2 As Long = FreeFile(), FileReady As Long, Flag As Boolean, CheckSpace As Long
        Dim K As Long, K1 As Long, SampBitSize As Long, StopPoint As Long, SampByteSize As Long, StartByte As Long

        MyCopyTemp = My.Computer.FileSystem.GetTempFileName

        K = 0
        Flag = True

        StartByte = 3840 + 1

        ' SingByte and SingByte1 each hold exactly one trace of Samples * 4 bytes, which is 2048
        ' for 512 samples.
        SampByteSize = (Samples * 4) - 1
        NSp_Samp = Samples * 4

        ReDim SingByte(SampByteSize)
        ReDim SingByte1(SampByteSize)

        Inx1 = FreeFile()
        FileOpen(Inx1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        Dim FLen As Long
        FLen = LOF(Inx1)

        Dim logfile As StreamWriter

        myFileStream = File.OpenWrite(MyTmpFile)

        ' Counts whole traces after the 3600-byte header, sized here with Sp_Samples, while the
        ' loop below steps by Samples.
        Sp_Amount = (FLen - 3600) \ ((Sp_Samples * 4) + 240) ' whole traces only

        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        ' Seeded so that the first decoded value above -32000 replaces MaxSig.
        MaxSig = -32000
        MinSig = 32000  'forcing the Min and Max values to original front
        ReDim GeoDataArray(Sp_Samples)
        Dim SingVal As Single
        Dim n As Short
        n = -1
        ' Fills the bit weights that IBM_convertor needs, from MantissaArray(0) = 0.5 down to
        ' MantissaArray(23) = 2^-24.
        For K = 0 To 23
            MantissaArray(K) = 2 ^ n
            n = n - 1
        Next K
        ' Points at byte 80 of the last whole trace's 240-byte header: the data start of that
        ' trace, minus 240, plus 80.
        Seek = StartByte + ((NSp_Samp + 240) * (Sp_Amount - 1) - 240 + 80)
        Dim Temp_Dist As Integer, Distance As Integer
        ' The 4-byte integer there is read in machine byte order as the line distance.
        FileGet(Inx1, Temp_Dist, Seek)
        Distance = Temp_Dist
        SegDistance = Distance

        If SegDistance <= 0 Then SP_ScansMeter = 0
        ' Traces per distance unit: 1000 traces over 50 gives 20; a distance of zero or less
        ' leaves it 0.
        If SegDistance > 0 Then SP_ScansMeter = Sp_Amount / SegDistance

        ' The loop bound goes one past the estimated count. The CheckSpace test ends the loop at
        ' the first trace that does not fit, and Sp_Amount becomes the number written.
        For K = 0 To Sp_Amount
            Application.DoEvents()
            If StopLoad Then
                Exit For
                NotCorrupted = False
                MyTmpFile = ""
                FileClose(Inx1)
                myFileStream.Close()
                myFileStream.Dispose()
                MDIParent1.PrBar.Visible = False
                Exit Sub
            End If
            MDIParent1.PrBar.Value = K
            Seek = StartByte + ((NSp_Samp + 240) * K)
            ShInd = 0
            CheckSpace = Seek + ((Samples * 4))
            If CheckSpace > FLen + 1 Then
                Sp_Amount = K
                Exit For
            End If

            FileGet(Inx1, SingByte1, Seek)
            Dim J As Integer

            ' Each 4-byte group is one sample; J steps through the trace in 4-byte groups and
            ' ShInd counts samples.
            For J = 0 To UBound(SingByte1) Step 4 'get the cell value from single precision floating point
                ByteIndex = J
                ' Format 5 is IEEE, already in the machine's byte order.
                If DataFormat = 5 Then BAToSingle(SingByte1, J) : Continue For
                ' Reversing the four bytes puts the IBM sign and exponent byte first, as
                ' IBM_convertor expects. Example: file bytes 00 00 10 41 become 41 10 00 00, which
                ' decodes to 1.0.
                SingByte(ByteIndex) = SingByte1(ByteIndex + 3)
                SingByte(ByteIndex + 1) = SingByte1(ByteIndex + 2)
                SingByte(ByteIndex + 2) = SingByte1(ByteIndex + 1)
                SingByte(ByteIndex + 3) = SingByte1(ByteIndex)
                IBM_convertor()
                GeoDataArray(ShInd) = CSng(IBM_value)
                ' On the IBM path only MaxSig is tracked, and MaxB_y takes it at the end.
                If IBM_value > MaxSig Then MaxSig = IBM_value
                ShInd = ShInd + 1
            Next J 'do one scan line at a time

            ' Each Single is written as its four BitConverter bytes, so the output uses the
            ' machine's byte order.
            For K1 = 0 To Sp_Samples - 1 'pull in the data points
                SingVal = GeoDataArray(K1)
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1 'end of the for for one scan line


            ' Four zero Singles close each trace record, giving (Sp_Samples + 4) * 4 bytes per
            ' trace, the same record size as DoFormat3.
            For K1 = 0 To 3 ' per radsys 115
                SingVal = 0
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1

        Next K 'end of the for for the whole file of scan points/samples

        MDIParent1.PrBar.Visible = False




        FileClose(Inx1)
        myFileStream.Close()

        Sp_bits = 16
        MaxB_y = MaxSig
        If StopLoad = False Then NotCorrupted = True

    End Sub


    ''' <summary>
    ''' Big-endian IBM reader: each sample's bytes already have the sign and exponent byte first, so
    ''' they go to IBM_convertor unchanged. Output records and range handling match DoFormat1, with
    ''' MaxB_y capped at 32767.
    ''' </summary>
    Private Sub DoFormat1_rev()
        On Error Resume Next
        NotCorrupted = False
        Dim Inx1 As Integer, ShortVal As Short, MyCopyTemp As String, Seek As Long
        Dim Inx2 As Long = FreeFile(), FileReady As Long, Flag As Boolean, CheckSpace As Long
        Dim K As Long, K1 As Long, SampBitSize As Long, StopPoint As Long, SampByteSize As Long, StartByte As Long

        MyCopyTemp = My.Computer.FileSystem.GetTempFileName

        K = 0
        Flag = True

        StartByte = 3840 + 1

        SampByteSize = (Samples * 4) - 1
        NSp_Samp = Samples * 4

        ReDim SingByte(SampByteSize)
        ReDim SingDoub(Samples)

        Inx1 = FreeFile()
        FileOpen(Inx1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)

        Dim FLen As Long
        FLen = LOF(Inx1)

        Dim logfile As StreamWriter

        myFileStream = File.OpenWrite(MyTmpFile)

        Sp_Amount = (FLen - 3600) \ ((Sp_Samples * 4) + 240) ' whole traces only

        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        MaxSig = -32000
        MinSig = 32000  'forcing the Min and Max values to original front
        ReDim GeoDataArray(Sp_Samples)
        Dim SingVal As Single
        Dim n As Short
        n = -1
        For K = 0 To 23
            MantissaArray(K) = 2 ^ n
            n = n - 1
        Next K
        Seek = StartByte + ((NSp_Samp + 240) * (Sp_Amount - 1) - 240 + 80)
        Dim Temp_Dist As Integer, Distance As Integer
        FileGet(Inx1, Temp_Dist, Seek)
        ' The distance field is stored high byte first, so NetworkToHostOrder converts it to the
        ' machine's order.
        Distance = System.Net.IPAddress.NetworkToHostOrder(Temp_Dist)
        SegDistance = Distance

        If SegDistance <= 0 Then SP_ScansMeter = 0
        If SegDistance > 0 Then SP_ScansMeter = Sp_Amount / SegDistance

        For K = 0 To Sp_Amount
            Application.DoEvents()
            If StopLoad Then
                Exit For
                NotCorrupted = False
                MsgBox("NotCorrupted = False")
                MyTmpFile = ""
                FileClose(Inx1)
                myFileStream.Close()
                myFileStream.Dispose()
                MDIParent1.PrBar.Visible = False
                Exit Sub
            End If
            MDIParent1.PrBar.Value = K
            Seek = StartByte + ((NSp_Samp + 240) * K)
            ShInd = 0
            CheckSpace = Seek + ((Samples * 4))
            If CheckSpace > FLen + 1 Then
                Sp_Amount = K
                Exit For
            End If

            ' The raw trace goes straight into SingByte, which IBM_convertor reads.
            FileGet(Inx1, SingByte, Seek)
            Dim J As Integer

            For J = 0 To UBound(SingByte) Step 4 'get the cell value from single precision floating point
                ByteIndex = J
                IBM_convertor()
                GeoDataArray(ShInd) = CSng(IBM_value)
                If IBM_value > MaxSig Then MaxSig = IBM_value
                ShInd = ShInd + 1
            Next J 'do one scan line at a time

            For K1 = 0 To Sp_Samples - 1 'pull in the data points
                SingVal = GeoDataArray(K1)
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1 'end of the for for one scan line


            For K1 = 0 To 3 ' per radsys 115
                SingVal = 0
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1

        Next K 'end of the for for the whole file of scan points/samples

        MDIParent1.PrBar.Visible = False




        FileClose(Inx1)
        myFileStream.Close()

        Sp_bits = 16
        MaxB_y = MaxSig
        If MaxB_y >= 32767 Then
            MaxB_y = 32767
        End If
        If StopLoad = False Then NotCorrupted = True

    End Sub


    ''' <summary>
    ''' Big-endian IEEE reader: each 4-byte group in SingByte is decoded by ieee745_convertor into
    ''' IEEE_val, and records are written as in the other readers. SP_ScansMeter is set to 0, and
    ''' MaxB_y ends at 32767.
    ''' </summary>
    Private Sub DoFormat5()
        NotCorrupted = False
        Dim Inx1 As Integer, Inx2 As Long = FreeFile(), Seek As Long, CheckSpace As Long
        Dim SampByteSize As Long
        Dim K As Long, K1 As Long, StartByte As Long
        Dim MyCopyTemp As String

        MyCopyTemp = My.Computer.FileSystem.GetTempFileName

        StartByte = 3840 + 1
        SampByteSize = (Samples * 4) - 1
        NSp_Samp = Samples * 4
        ReDim SingByte(SampByteSize)

        Inx1 = FreeFile()
        FileOpen(Inx1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        Dim FLen As Long
        FLen = LOF(Inx1)

        myFileStream = File.OpenWrite(MyTmpFile)

        Sp_Amount = (FLen - 3600) \ ((Sp_Samples * 4) + 240) ' whole traces only

        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True
        MaxSig = -32000
        MinSig = 32000  'forcing the Min and Max values to original front
        Dim n As Short
        n = -1
        For K = 0 To 23
            MantissaArray(K) = 2 ^ n
            n = n - 1
        Next K
        SP_ScansMeter = 0
        ' Room for all Samples values decoded from a trace; only Sp_Samples are written.
        ReDim GeoDataArray(Samples)
        For K = 0 To Sp_Amount
            Application.DoEvents()
            If StopLoad Then
                Exit For
            End If
            MDIParent1.PrBar.Value = K
            Seek = StartByte + ((NSp_Samp + 240) * K)
            ShInd = 0
            CheckSpace = Seek + ((Samples * 4))
            If CheckSpace > FLen + 1 Then
                Sp_Amount = K
                Exit For
            End If
            FileGet(Inx1, SingByte, Seek)

            Dim J As Integer

            ' The converter reads SingByte at ByteIndex, so ByteIndex is set before each call.
            For J = 0 To UBound(SingByte) Step 4
                ByteIndex = J
                ieee745_convertor()
                GeoDataArray(ShInd) = IEEE_val
                ShInd = ShInd + 1
            Next J 'do one scan line at a time

            Dim SingVal As Single

            For K1 = 0 To Sp_Samples - 1 'pull in the data points
                SingVal = GeoDataArray(K1)
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop

            Next K1
            For K1 = 0 To 3 ' per radsys 115
                SingVal = 0
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1
        Next K 'end of the for for the whole file of scan points/samples

        MDIParent1.PrBar.Visible = False




        FileClose(Inx1)
        myFileStream.Close()

        If MaxSig > MinSig * -1 Then MaxB_y = MaxSig
        If MaxSig < MinSig * -1 Then MaxB_y = MinSig
        Sp_bits = 16
        MaxB_y = 32767
        If StopLoad = False Then NotCorrupted = True

    End Sub 'end of procedure
    ''' <summary>
    ''' Converts the four bytes at index, in machine order, to a Single and stores it at
    ''' GeoDataArray(ShInd). It widens MaxSig and MinSig and advances ShInd, so the caller's loop
    ''' does not touch ShInd on this path.
    ''' </summary>
    Private Sub BAToSingle(ByVal bytes() As Byte, ByVal index As Integer)
        Dim SingVal As Single = BitConverter.ToSingle(bytes, index)
        GeoDataArray(ShInd) = SingVal
        If SingVal > MaxSig Then MaxSig = SingVal
        If SingVal < MinSig Then MinSig = SingVal
        ShInd = ShInd + 1
    End Sub


    ''' <summary>
    ''' Big-endian 16-bit reader: FileGet fills SingInt in machine order, and each sample is
    ''' byte-swapped with NetworkToHostOrder. The sample is then written as a Single straight to the
    ''' stream, with four zero Singles after each trace. FilesMax and FilesMin track the extremes as
    ''' in DoFormat3.
    ''' </summary>
    Private Sub DoFormat3_rev()

        Dim Seek As Long, StartByte As Long
        Dim Inx1 As Integer, CheckSpace As Long
        Dim K As Long, K1 As Long

        Dim SampByteSize As Long
        Dim SampMaxIndex As Short


        StartByte = 3840 + 1
        SampMaxIndex = Samples - 1
        SampByteSize = (Samples * 2) - 1
        NSp_Samp = Samples * 2

        '   got here in short numbers
        ReDim SingInt(SampMaxIndex)



        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True

        Inx1 = FreeFile()
        FileOpen(Inx1, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read)
        myFileStream = File.OpenWrite(MyTmpFile)


        Dim PutPos As Long
        PutPos = 1

        ' Same whole-trace count as DoFormat3; it replaces the provisional value from Segy2SP_rev
        ' or DoLitva.
        Sp_Amount = Fix(Sp_Size - 3600) \ ((Samples * 2) + 240) ' whole traces only

        SP_ScansMeter = 0

        For K = 0 To Sp_Amount - 1
            Application.DoEvents()
            If StopLoad Then
                Exit For
            End If
            MDIParent1.PrBar.Value = K
            Seek = StartByte + ((NSp_Samp + 240) * K)
            CheckSpace = Seek + (Samples * 2)
            If CheckSpace > Sp_Size + 1 Then
                Sp_Amount = K
                Exit For
            End If

            FileGet(Inx1, SingInt, Seek)

            ReDim GeoDataArray(Sp_Samples)
            Dim SingVal As Single

            For K1 = 0 To Sp_Samples - 1
                ' The samples are stored high byte first.
                SingVal = System.Net.IPAddress.NetworkToHostOrder(SingInt(K1))
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
                If SingVal > FilesMax Then
                    FilesMax = SingVal
                End If
                If SingVal < FilesMin Then
                    FilesMin = SingVal
                End If


            Next K1
            For K1 = 0 To 3 ' per radsys 115
                SingVal = 0
                bytMCONVAL = BitConverter.GetBytes(SingVal)
                For lngLoop = 0 To 3
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                Next lngLoop
            Next K1

        Next K

        MDIParent1.PrBar.Visible = False


        FileClose(Inx1)
        myFileStream.Close()

        MaxB_y = Fix(FilesMax)
        min_y = Fix(FilesMin)
        If MaxB_y >= 33000 Then
            MaxB_y = 32767
            min_y = 32767
        End If
        If StopLoad = False Then NotCorrupted = True

    End Sub

    ''' <summary>
    ''' Turns the byte in a1 into two uppercase hex digits in ResString by repeated division by 16,
    ''' putting each remainder in front. Example: 26 gives remainder 10 (A) and then 1, so 1A. A 0
    ''' never enters the loop and becomes 00.
    ''' </summary>
    Private Sub Dec2Hex()
        Dim Rem1 As Double, MyTempA As String
        Decnum = a1

        MyTempA = ""
        While Decnum
            Rem1 = Decnum - Int(Decnum / 16) * 16

            If Rem1 < 10 Then
                ' For a remainder below 10, the first character of its decimal text is the digit
                ' itself.
                MyTempA = CStr(Chr(Asc(CStr(Rem1)))) + MyTempA

            Else
                ' Remainders 10 to 15 map to A to F, starting from character code 65.
                MyTempA = CStr(Chr(65 + Rem1 - 10)) + MyTempA
            End If
            Decnum = CShort(Int(Decnum / 16))
        End While
        If MyTempA = "" Then MyTempA = "0"
        ResString = MyTempA

        ' Pads a single digit with a leading zero, so two joined bytes always make four hex
        ' digits.
        If Len(ResString) < 2 Then
            While Len(ResString) <> 2
                ResString = "0" + ResString
            End While
        End If
    End Sub

    ''' <summary>
    ''' Working state of Dec2Hex and the float converters; each converter leaves its result in
    ''' IBM_value or IEEE_val, which the caller reads right after the call.
    ''' </summary>
    Dim Decnum As Short, MeSingle As Single, MeBits As String
    Dim IBM_value As Double, IEEE_value As Double
    Dim Sine As Short, Expon As Single, MantissaStr As String
    Dim rotShift As Byte
    Dim sum1 As Double, sum2 As Double, sum3 As Double, Mantissa As Double
    Dim IEEE_val As Single

    ''' <summary>
    ''' Decodes a big-endian IEEE 754 single at SingByte(ByteIndex). The sign comes from the top bit
    ''' of the first byte, and the 8-bit exponent from that byte's other 7 bits plus the top bit of
    ''' the second byte. The 23 fraction bits carry an implied leading 1. Example: 3F 80 00 00 gives
    ''' exponent 127, so 2^0, with fraction 0, so IEEE_val = 1.0.
    ''' </summary>
    Private Sub ieee745_convertor()
        sum1 = 0
        sum2 = 0
        sum3 = 0
        'gets the byte from the datafile, 4 total for 1 cell value
        Dim Expon2 As Byte, c_sign As Short, Temp_i As Short, Count As Short, c_Exp As Short, d_Exp As Short, aMantissa As Double
        Dim Temp_a As Short, i As Short, Temp_result As Double
        Temp_i = SingByte(ByteIndex) And 128
        If Temp_i Then c_sign = -1 Else c_sign = 1
        Temp_i = SingByte(ByteIndex) And 127
        ' Doubling shifts the 7 exponent bits up one place; the second byte's top bit then
        ' supplies the lowest exponent bit.
        Expon2 = Fix(Temp_i * 2)
        Temp_a = SingByte(ByteIndex + 1) And 128
        aMantissa = Fix(Temp_a / 128)
        c_Exp = Expon2 + aMantissa
        ' Removes the bias of 127.
        d_Exp = c_Exp - 127
        Expon = 2 ^ d_Exp
        Count = -1
        For i = 0 To 23
            MantissaArray(i) = 2 ^ Count
            Count = Count - 1
        Next i
        'binary to decimal data conversion
        rotShift = SingByte(ByteIndex + 1)
        ' Bits are taken lowest first: bit 0 of the second byte weighs 2^-7 and bit 6 weighs 2^-1.
        ' The seven passes leave out bit 7, which belongs to the exponent.
        For i = 7 To 1 Step -1
            Temp_i = rotShift And 1
            Temp_result = 2 ^ -i * Temp_i
            sum1 = sum1 + Temp_result
            rotShift = Fix(rotShift / 2)
        Next i
        rotShift = SingByte(ByteIndex + 2)
        ' In the third byte, bit 0 weighs 2^-15 and bit 7 weighs 2^-8.
        For i = 15 To 8 Step -1
            Temp_i = rotShift And 1
            Temp_result = 2 ^ -i * Temp_i
            sum2 = sum2 + Temp_result
            rotShift = Fix(rotShift / 2)
        Next i
        rotShift = SingByte(ByteIndex + 3)
        ' The fourth byte covers 2^-23 up to 2^-16.
        For i = 23 To 16 Step -1
            Temp_i = rotShift And 1
            Temp_result = 2 ^ -i * Temp_i
            sum3 = sum3 + Temp_result
            rotShift = Fix(rotShift / 2)
        Next i
        ' Adds the implied leading 1 of a normalized value.
        Mantissa = 1 + sum1 + sum2 + sum3
        IEEE_val = Expon * c_sign * Mantissa
    End Sub


    ''' <summary>
    ''' Decodes an IBM hexadecimal float stored sign-and-exponent byte first at SingByte(ByteIndex).
    ''' The value is 16^(exponent - 64) * sign * fraction, where the fraction comes from the next 24
    ''' bits with no implied leading digit. The weights come from MantissaArray, so that array must
    ''' be filled first.
    ''' </summary>
    Private Sub IBM_convertor()
        'calculates the accumulated sum for each bit 
        sum1 = 0
        sum2 = 0
        sum3 = 0
        Dim Temp_i As Short, Sign As Short, i As Short, Temp_Result As Double
        Temp_i = SingByte(ByteIndex) And 128
        If Temp_i Then Sign = -1 Else Sign = 1
        Temp_i = SingByte(ByteIndex) And 127
        Expon = Temp_i - 64 'removes the 64 bias
        rotShift = SingByte(ByteIndex + 1)
        ' The lowest bit of the second byte uses weight index 7 (2^-8) and its top bit index 0
        ' (2^-1). Example: 0x10 sets only the 2^-4 bit, so with exponent byte 0x41 the value is 16
        ' * 0.0625 = 1.
        For i = 8 To 1 Step -1
            Temp_i = rotShift And 1
            Temp_Result = Temp_i * MantissaArray(i - 1)
            sum1 = sum1 + Temp_Result
            rotShift = Fix(rotShift / 2)
        Next i
        rotShift = SingByte(ByteIndex + 2)
        For i = 16 To 9 Step -1
            Temp_i = rotShift And 1
            Temp_Result = Temp_i * MantissaArray(i - 1)
            sum2 = sum2 + Temp_Result
            rotShift = Fix(rotShift / 2)
        Next i
        rotShift = SingByte(ByteIndex + 3)
        For i = 24 To 17 Step -1
            Temp_i = rotShift And 1
            Temp_Result = Temp_i * MantissaArray(i - 1)
            sum3 = sum3 + Temp_Result
            rotShift = Fix(rotShift / 2)
        Next i
        Mantissa = sum1 + sum2 + sum3
        IBM_value = (16 ^ Expon) * Sign * Mantissa
    End Sub
    ''' <summary>
    ''' Reads a string of 0 and 1 characters from the right, adding Pow(i - 1) for each 1. Example:
    ''' 101 gives 1 + 4 = 5, and an empty string gives 0.
    ''' </summary>
    Function Bin2Dec(ByVal nBin As String) As Decimal
        Dim nDec As Decimal
        For i As Long = 1 To Len(nBin)
            ' With Option Strict Off, the one-character string is converted to a number before
            ' being compared with 1, so a character that is not a digit makes the conversion
            ' throw.
            nDec += IIf(Mid(nBin, Len(nBin) - i + 1, 1) = 1, Pow(i - 1), 0)
        Next i
        Bin2Dec = nDec
    End Function
    ''' <summary>
    ''' Returns 2^op as a Decimal by repeated doubling from 2. An op of 0 returns 1, and for op
    ''' below 0 the loop never runs, so the result is 2. Example: op = 3 doubles twice, from 2 to 8.
    ''' </summary>
    Function Pow(ByVal op As Long) As Decimal
        If op = 0 Then
            Pow = 1
        Else
            Dim rs As Decimal = 2
            For i As Long = 1 To op - 1
                rs = rs * 2
            Next i
            Pow = rs
        End If
    End Function
    ''' <summary>
    ''' Splits the low 8 bits of val into the module-level BitArray, with the most significant bit
    ''' at BitArray(0). Example: 5 gives BitArray = 0,0,0,0,0,1,0,1.
    ''' </summary>
    Function Dec2Bit(ByVal val As Short) As Short

        Dim TheNum As Double, i As Short, Bits As Short, xNum As Double, nIndex As Short
        Dim MyTempArr(7) As Short

        Bits = 8
        TheNum = val
        'want to get the most significant bit in position bit 0
        For i = 1 To Bits
            xNum = TheNum / (2 ^ (Bits - i))
            If xNum >= 1 Then
                MyTempArr(Bits - i) = 1
                TheNum = TheNum - (2 ^ (Bits - i))
            End If
            If xNum < 1 Then
                MyTempArr(Bits - i) = 0
            End If
        Next i

        nIndex = 7

        ' Reverses the order so that BitArray(0) holds bit 7.
        For i = 0 To 7
            BitArray(i) = MyTempArr(nIndex)
            nIndex = nIndex - 1
        Next i

    End Function
End Module
