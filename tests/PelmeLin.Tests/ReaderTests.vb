Imports System.Text

''' <summary>
''' Each format, made as its reader expects it (20 traces of 64 samples,
''' sample k of trace t = Profiles.Value(t, k)), opened through File > Open.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' Writes a zero-filled file of size bytes, then lets fill overwrite parts of it, so every
    ''' offset that fill skips stays zero.
    ''' </summary>
    Private Shared Function Create(ByVal name As String, ByVal size As Integer, ByVal fill As Action(Of IO.BinaryWriter)) As String
        Dim path As String = IO.Path.Combine(Profiles.Folder(), name)
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            w.Write(New Byte(size - 1) {})
            fill(w)
        End Using
        Return path
    End Function

    Private Shared Sub At(ByVal w As IO.BinaryWriter, ByVal offset As Integer)
        w.Seek(offset, IO.SeekOrigin.Begin)
    End Sub

    ''' <summary>Trace t's 64 samples as Int16.</summary>
    Private Shared Sub WriteTrace(ByVal w As IO.BinaryWriter, ByVal t As Integer)
        For k As Integer = 0 To 63
            w.Write(Profiles.Value(t, k))
        Next
    End Sub

    ''' <summary>
    ''' Reverses the array in place and returns it. On a little-endian host this turns
    ''' BitConverter's bytes into big-endian order.
    ''' </summary>
    Private Shared Function BigEndian(ByVal bytes() As Byte) As Byte()
        Array.Reverse(bytes)
        Return bytes
    End Function

    ''' <summary>IBM single precision: sign, base-16 exponent excess 64, 24-bit fraction.</summary>
    Private Shared Function Ibm(ByVal v As Double) As Integer
        ' Zero returns at once because neither loop could bring 0 into the range 1/16 <= f < 1.
        If v = 0 Then Return 0
        Dim f As Double = Math.Abs(v), e As Integer = 64
        ' The loops scale f by powers of 16 into [1/16, 1), counting the exponent from 64. For
        ' example, 3100 is divided three times to 3100 / 4096 = 0.7568 with e = 67, giving (67 <<
        ' 24) Or 12697600 = &H43C1C000.
        Do While f >= 1 : f /= 16 : e += 1 : Loop
        Do While f < 1 / 16 : f *= 16 : e -= 1 : Loop
        Return If(v < 0, &H80000000, 0) Or (e << 24) Or CInt(f * (1 << 24))
    End Function

    ''' <summary>The temp file's records of a window: Sp_Samples + 4 Singles each.</summary>
    Private Shared Function Records(ByVal win As MainForm) As Single()()
        Dim bytes() As Byte = IO.File.ReadAllBytes(win.lblTempF.Text)
        ' Bytes per temp record: 64 samples give (64 + 4) * 4 = 272.
        Dim rec As Integer = (CInt(win.lblSampl.Text) + 4) * 4
        ' The record count is rounded up, and the last record may be shorter. A partial trailing
        ' record therefore shows up as an extra short entry instead of being dropped.
        Return Enumerable.Range(0, (bytes.Length + rec - 1) \ rec).Select(
            Function(r) Enumerable.Range(0, Math.Min(rec, bytes.Length - r * rec) \ 4).Select(Function(i) BitConverter.ToSingle(bytes, r * rec + i * 4)).ToArray()).ToArray()
    End Function

    ''' <summary>A whole record for each of the 20 traces, samples first.. of its trace, then 4 zeros.</summary>
    Private Shared Sub HoldsTraces(ByVal win As MainForm, ByVal first As Integer)
        Dim recs = Records(win)
        Dim samples As Integer = CInt(win.lblSampl.Text)
        ' Exactly 20 records are required, so a 21st record made from a cut trace fails here.
        Assert.Equal(20, recs.Length)
        Assert.Equal(20, PublicSettings.Sp_Amount)
        For t As Integer = 0 To 19
            ' Samples before first are not compared, since some formats put a marker flag or
            ' marker word there.
            For k As Integer = first To samples - 1
                Assert.Equal(Profiles.Value(t, k), recs(t)(k), 3)   ' be5's decoder makes 0 into 2^-127
            Next
            ' The record must end in exactly four zero Singles. This also fails any record shorter
            ' than samples + 4.
            Assert.Equal(New Single(3) {}, recs(t).Skip(samples).ToArray())
        Next
    End Sub

    Private Shared Function OpenOne(ByVal path As String) As MainForm
        ' Main returns the shared parent and starts it only on first use.
        Return Profiles.Open(TestApp.Main(), path).Single()
    End Function

    <Fact>
    Public Sub GsfWithMarkers()
        Dim win As MainForm = OpenOne(Profiles.Gsf("markers.gsf", 20, 5, 12, 19))
        ' first is 1 because sample 0 of a record is where a marker is flagged.
        HoldsTraces(win, 1)
        Assert.Equal(3, PublicSettings.SP_MarkerAm)
        ' Records 5, 12 and 19, named as markers, hold 32767 in sample 0. Unmarked record 4 keeps
        ' its own value, Value(4, 0) = -3196.
        Assert.Equal({32767.0F, 32767.0F, 32767.0F, CSng(Profiles.Value(4, 0))}, {Records(win)(5)(0), Records(win)(12)(0), Records(win)(19)(0), Records(win)(4)(0)})
        ' 50 is the second Int16 written at offset 31 of the .gsf header.
        Assert.Equal(50, PublicSettings.SP_ScansMeter)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    ''' <summary>Scans 5 and 12 (where there are) carry a marker word, the others normal.</summary>
    Private Shared Function Dzt(ByVal name As String, ByVal eightBit As Boolean, Optional ByVal scans As Integer = 20, Optional ByVal normal As Integer = &H8000) As String
        ' The size is a 1024-byte header plus 64 samples a scan at 1 or 2 bytes each; 20 16-bit
        ' scans give 1024 + 2560 = 3584.
        Return Create(name, 1024 + scans * 64 * If(eightBit, 1, 2),
            Sub(w)
                At(w, 0) : w.Write(If(eightBit, &H7FFUS, &HFFUS)) : At(w, 4) : w.Write(64S) : w.Write(If(eightBit, 8S, 16S))
                At(w, 10) : w.Write(32.0F) : w.Write(40.0F) : w.Write(0.5F) : w.Write(2.0F) : w.Write(64.0F)
                At(w, 32) : w.Write(CUShort(10 << 11 Or 20 << 5 Or 15)) : w.Write(CUShort(40 << 9 Or 3 << 5 Or 15))
                At(w, 44) : w.Write(900S) : w.Write(9S) : At(w, 52) : w.Write(1S) : w.Write(9.0F)
                ' The values from offset 128 to 152 come back as RangeGainIndex, RGArray(1),
                ' RGArray(2), LP_fr, HP_fr and Stacking in the test.
                At(w, 128) : w.Write(CByte(2)) : At(w, 130) : w.Write(10.0F) : w.Write(20.0F)
                At(w, 140) : w.Write(800.0F) : At(w, 146) : w.Write(100.0F) : At(w, 152) : w.Write(8.0F)
                At(w, 900) : w.Write(Encoding.ASCII.GetBytes("DZT notes")) : At(w, 1024)
                For t As Integer = 0 To scans - 1
                    For k As Integer = 0 To 63
                        ' Sample 1 of each scan is the marker word. It differs from the other
                        ' scans only on scans 5 and 12.
                        Dim marker As Boolean = (t = 5 Or t = 12)
                        If eightBit Then
                            ' 8-bit samples are bytes centred on 128. Marker scans write 200 at
                            ' sample 1 and others write 128; every other sample is k + 96.
                            w.Write(CByte(If(k = 1, If(marker, 200, 128), k + 96)))
                        Else
                            ' 16-bit samples are stored offset by 32768; for example, Value(3, 2)
                            ' = -2997 is written as 29771.
                            w.Write(CUShort(If(k = 1, If(marker, &HE800, normal), Profiles.Value(t, k) + 32768)))
                        End If
                    Next
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub Dzt16And8BitWithMarkersGainAndText()
        ' a normal marker word other than 0x8000, so an unread scan would count as a marker
        Dim win As MainForm = OpenOne(Dzt("t16.dzt", False, 20, &H8100))
        Dim recs = Records(win)
        Assert.Equal(20, recs.Length)
        Assert.Equal(CSng(Profiles.Value(3, 2)), recs(3)(2))
        Assert.Equal(CSng(Profiles.Value(3, 63)), recs(3)(63))
        Assert.Equal(CSng(Profiles.Value(19, 63)), recs(19)(63))
        ' Sample 0 reads 32767 on marked scans 5 and 12, and 0 on the others.
        Assert.Equal({0.0F, 32767.0F, 32767.0F, 0.0F}, {recs(4)(0), recs(5)(0), recs(12)(0), recs(19)(0)})
        Assert.Equal(2, PublicSettings.SP_MarkerAm)
        Assert.Equal({2, 10.0F, 20.0F, 800, 100, 8.0F}, {GSII.RangeGainIndex, GSII.RGArray(1), GSII.RGArray(2), PublicSettings.LP_fr, PublicSettings.HP_fr, PublicSettings.Stacking})
        Assert.Equal("DZT notes", win.txtText.Text)
        Assert.Equal(1000000000.0, PublicSettings.Sp_SampleRate)
        ProfileWindowTests.CloseAll(TestApp.Main())

        win = OpenOne(Dzt("t8.dzt", True))
        recs = Records(win)
        ' Bytes come back less 128: marker byte 200 gives 72, normal 128 gives 0, and sample 63 of
        ' scan 4 (63 + 96 = 159) gives 31. Sample 0 of marked scan 5 is 128.
        Assert.Equal({128.0F, 72.0F, 0.0F, 0.0F, 31.0F}, {recs(5)(0), recs(5)(1), recs(4)(0), recs(4)(1), recs(4)(63)})
        Assert.Equal(128, PublicSettings.MaxB_y)
        ProfileWindowTests.CloseAll(TestApp.Main())

        ' fewer than the 10 scans that the normal marker word is counted over
        win = OpenOne(Dzt("short.dzt", False, 8))
        Assert.Equal(8, Records(win).Length)
        ' Of the two marker scans only scan 5 exists, so one marker is counted.
        Assert.Equal(1, PublicSettings.SP_MarkerAm)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    ''' <summary>20 traces of the given samples, as Int16, with no header.</summary>
    Private Shared Function Samples16(ByVal name As String, ByVal samples As Integer) As String
        ' There is no header, only 20 * 2 * samples bytes; for example, 66 samples make 2640
        ' bytes.
        Return Create(name, 20 * 2 * samples,
            Sub(w)
                At(w, 0)
                For t As Integer = 0 To 19
                    For k As Integer = 0 To samples - 1
                        w.Write(Profiles.Value(t, k))
                    Next
                Next
            End Sub)
    End Function

    ''' <summary>A .rd3 of 20 traces of 66 samples, with its .rad.</summary>
    Private Shared Function Rd3(ByVal name As String) As String
        Dim path As String = Samples16(name, 66)
        ' The .rad beside the .rd3 holds the sample count, time window and distance interval that
        ' the test expects back.
        IO.File.WriteAllText(IO.Path.ChangeExtension(path, ".rad"), "SAMPLES:66" & vbCrLf & "FREQUENCY:1000.000000" & vbCrLf & "DISTANCE INTERVAL:1.500000" & vbCrLf & "TIMEWINDOW:64.000000" & vbCrLf & "START POSITION:0.000000" & vbCrLf)
        Return path
    End Function

    <Fact>
    Public Sub MalaFindsItsRadInAFolderWithCapitalsWhateverItsCase()
        ' 66 samples a trace, of which the first 64 are shown
        Dim rd3 As String = ReaderTests.Rd3("DAT_0001.rd3")
        ' The name must contain capitals, so the check can't pass on an all-lower-case path.
        Assert.NotEqual(rd3.ToLower(), rd3)
        Dim win As MainForm = OpenOne(rd3)
        HoldsTraces(win, 0)
        Assert.Equal(64, PublicSettings.Time_Range)
        ' The scan density is the inverse of the .rad's distance interval of 1.5.
        Assert.Equal(1 / 1.5F, PublicSettings.SP_ScansMeter, 4)
        Assert.Equal(1000000000.0, PublicSettings.Sp_SampleRate)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    Private Shared Function SegY(ByVal name As String, ByVal format As Short, ByVal big As Boolean, ByVal samples As Short) As String
        Dim bytes As Integer = If(format = 3, 2, 4)
        ' v is taken As Object, so GetBytes binds at run time to the boxed value's type: 1000S
        ' gives 2 bytes, while 95 and a Single give 4. The literal's type thus sets the field
        ' width.
        Dim word = Function(v As Object) If(big, BigEndian(BitConverter.GetBytes(v)), BitConverter.GetBytes(v))
        ' The file is a 3600-byte header, then for each trace a 240-byte header plus samples of 2
        ' bytes (format 3) or 4 bytes (otherwise).
        Return Create(name, 3600 + 20 * (240 + samples * bytes),
            Sub(w)
                At(w, 3216) : w.Write(word(1000S)) : At(w, 3220) : w.Write(word(samples)) : At(w, 3224) : w.Write(word(format)) : At(w, 3254) : w.Write(1S)
                For t As Integer = 0 To 19
                    Dim start As Integer = 3600 + t * (240 + samples * bytes)
                    ' Each trace header has the Integer 95 at offset 80, which the format-1 check
                    ' divides by. The sample count and 1000 follow at 114 and 116.
                    At(w, start + 80) : w.Write(word(95)) : At(w, start + 114) : w.Write(word(samples)) : w.Write(word(1000S))
                    At(w, start + 240)
                    For k As Integer = 0 To samples - 1
                        Dim v As Short = Profiles.Value(t, k)
                        ' Format 3 stores the Int16 itself, format 1 its IBM float bits, and
                        ' format 5 an IEEE Single.
                        w.Write(If(format = 3, word(v), If(format = 1, word(Ibm(v)), word(CSng(v)))))
                    Next
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub SegYFormats3_1And5InBothByteOrders()
        ' be5 with 62 samples: all are decoded, the first 60 shown
        For Each f In {New With {.Name = "le3.sgy", .Format = 3S, .Big = False, .Samples = 64S}, New With {.Name = "le1.segy", .Format = 1S, .Big = False, .Samples = 64S},
                       New With {.Name = "le5.sgy", .Format = 5S, .Big = False, .Samples = 64S}, New With {.Name = "be3.sgy", .Format = 3S, .Big = True, .Samples = 64S},
                       New With {.Name = "be1.sgy", .Format = 1S, .Big = True, .Samples = 64S}, New With {.Name = "be5.sgy", .Format = 5S, .Big = True, .Samples = 62S}}
            Dim win As MainForm = OpenOne(SegY(f.Name, f.Format, f.Big, f.Samples))
            HoldsTraces(win, 0)
            ' Time_Range equals the sample count written: 64, or 62 for be5.
            Assert.Equal(f.Samples, PublicSettings.Time_Range)
            ' 3119 is the largest sample written, Value(19, 63) = 100 * 31 + 19.
            Assert.Equal(If(f.Format = 5 And f.Big, 32767, 3119), PublicSettings.MaxB_y)
            ' format 1 counts 20 traces over the last trace's group X, 95
            If f.Format = 1 Then Assert.Equal(20 / 95.0F, PublicSettings.SP_ScansMeter, 4)
            ProfileWindowTests.CloseAll(TestApp.Main())
        Next
    End Sub

    ''' <summary>20 traces with 128-byte headers, of 64 Int16 samples, or of bytes k + 96 when bytes is 1.</summary>
    Friend Shared Function Dt1(ByVal name As String, ByVal window As Single, Optional ByVal bytes As Integer = 2) As String
        ' Each trace is a 128-byte header followed by 64 samples of bytes each, so 2-byte samples
        ' make 256-byte records.
        Dim rec As Integer = 128 + 64 * bytes
        Return Create(name, 20 * rec,
            Sub(w)
                For t As Integer = 0 To 19
                    ' The header's second Single is the trace's position t, so without a .hd the
                    ' last position is 19.
                    At(w, t * rec) : w.Write(CSng(t + 1)) : w.Write(CSng(t)) : w.Write(64.0F)
                    ' window is written at offsets 24 and 32; passing 0 leaves the time window to
                    ' the .hd.
                    At(w, t * rec + 20) : w.Write(CSng(bytes)) : w.Write(window) : At(w, t * rec + 32) : w.Write(window)
                    At(w, t * rec + 128)
                    ' One-byte samples run from 96 through 159 in every trace.
                    If bytes = 1 Then w.Write(Enumerable.Range(96, 64).Select(Function(b) CByte(b)).ToArray()) Else WriteTrace(w, t)
                Next
            End Sub)
    End Function

    Private Shared Function Hd(ByVal dt1 As String, ByVal extension As String) As String
        ' The header gives 20 traces from position 0 to 10, which reads back as 2 scans per metre.
        IO.File.WriteAllText(IO.Path.ChangeExtension(dt1, extension), "NUMBER OF TRACES   = 20" & vbCrLf & "NUMBER OF PTS/TRC  = 64" & vbCrLf & "TOTAL TIME WINDOW  = 64" & vbCrLf & "STARTING POSITION  = 0" & vbCrLf & "FINAL POSITION     = 10" & vbCrLf)
        Return dt1
    End Function

    <Fact>
    Public Sub Dt1WithAndWithoutItsHdAndOneByteSamples()
        ' The upper-case .HD is found, and only it holds the time window
        Dim withHd As String = Hd(Dt1("LINE01.DT1", 0), ".HD")
        For Each path In {withHd, Dt1("nohd.dt1", 64)}
            Dim win As MainForm = OpenOne(path)
            HoldsTraces(win, 0)
            Assert.Equal(64, PublicSettings.Time_Range)
            ' 20 traces over 10 m from the .hd; without it, over the last trace's position, 19
            Assert.Equal(If(path = withHd, 2.0F, 20 / 19.0F), PublicSettings.SP_ScansMeter, 4)
            ProfileWindowTests.CloseAll(TestApp.Main())
        Next

        ' one byte a sample, centred on 128
        Dim recs = Records(OpenOne(Hd(Dt1("bytes.dt1", 0, 1), ".hd")))
        Assert.Equal(20, recs.Length)
        ' Less 128, sample 0 (96) gives -32, sample 32 (128) gives 0 and sample 63 (159) gives 31.
        ' Index 64 is the first of the four trailing zeros.
        Assert.Equal({-32.0F, 0.0F, 31.0F, 0.0F}, {recs(19)(0), recs(19)(32), recs(19)(63), recs(19)(64)})
        Assert.Equal(8, PublicSettings.Sp_bits)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    Friend Shared Function Ids(ByVal name As String) As String
        ' 2813 bytes is a 173-byte header plus 20 traces of a 4-byte lead and 128 sample bytes:
        ' 173 + 20 * 132.
        Return Create(name, 2813,
            Sub(w)
                At(w, 120) : w.Write(New Byte() {&H20, &H48, &H15, &H4}) : At(w, 133) : w.Write(64)
                At(w, 155) : w.Write(Encoding.ASCII.GetBytes("..  6.4000E-08"))
                At(w, 173)
                For t As Integer = 0 To 19
                    w.Write(New Byte() {&H52, 0, 0, 0}) : WriteTrace(w, t)
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub IdsDt()
        HoldsTraces(OpenOne(Ids("ids.dt")), 0)
        Assert.Equal(64, PublicSettings.Time_Range, 3)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    ''' <summary>The file with zero bytes appended, as when a recording ends in the middle of a trace.</summary>
    Private Shared Function Cut(ByVal path As String, ByVal bytes As Integer) As String
        Using f As New IO.FileStream(path, IO.FileMode.Append)
            ' New Byte(bytes - 1) makes exactly bytes zeros.
            f.Write(New Byte(bytes - 1) {}, 0, bytes)
        End Using
        Return path
    End Function

    <Fact>
    Public Sub ACutLastTraceIsLeftOut()
        ' a little more than half a trace after the 20 whole ones; the .sgy's ends 10 bytes into its samples
        For Each f In {New With {.Path = Cut(Dzt("cut.dzt", False), 70), .First = 2}, New With {.Path = Cut(Profiles.Gsf("cut.gsf", 20), 100), .First = 0},
                       New With {.Path = Cut(Rd3("cut.rd3"), 80), .First = 0}, New With {.Path = Cut(Dt1("cut.dt1", 64), 200), .First = 0},
                       New With {.Path = Cut(Ids("cut.dt"), 100), .First = 0}, New With {.Path = Cut(SegY("cut.sgy", 3, False, 64), 250), .First = 0}}
            ' Each cut is more than half a record: 70 of a 128-byte scan, 100 of 168, 80 of 132,
            ' 200 of 256, 100 of 132, and 250 of 240 + 128 for the .sgy.
            Dim wins() As MainForm = Nothing
            ' MessageOf returns Nothing when no message box is answered, so the cut file must open
            ' without one.
            Assert.Null(TestApp.MessageOf(Sub() wins = Profiles.Open(TestApp.Main(), f.Path)))
            Assert.True(PublicSettings.NotCorrupted)
            ' HoldsTraces requires exactly 20 records, so the partial trace must be left out. The
            ' .dzt starts at sample 2 because samples 0 and 1 hold its marker flag and marker
            ' word.
            HoldsTraces(wins.Single(), f.First)
            ProfileWindowTests.CloseAll(TestApp.Main())
        Next
    End Sub

End Class
