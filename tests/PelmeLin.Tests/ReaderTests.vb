Imports System.Text

''' <summary>
''' Each format, made as its recipe in shared/analysis/readers.md says (20 traces of 64 samples,
''' sample k of trace t = Profiles.Value(t, k)), opened through File > Open.
''' </summary>
Public Class ReaderTests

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

    Private Shared Function BigEndian(ByVal bytes() As Byte) As Byte()
        Array.Reverse(bytes)
        Return bytes
    End Function

    ''' <summary>IBM single precision: sign, base-16 exponent excess 64, 24-bit fraction.</summary>
    Private Shared Function Ibm(ByVal v As Double) As Integer
        If v = 0 Then Return 0
        Dim f As Double = Math.Abs(v), e As Integer = 64
        Do While f >= 1 : f /= 16 : e += 1 : Loop
        Do While f < 1 / 16 : f *= 16 : e -= 1 : Loop
        Return If(v < 0, &H80000000, 0) Or (e << 24) Or CInt(f * (1 << 24))
    End Function

    ''' <summary>The temp file's records of a window: Sp_Samples + 4 Singles each.</summary>
    Private Shared Function Records(ByVal win As MainForm) As Single()()
        Dim bytes() As Byte = IO.File.ReadAllBytes(win.lblTempF.Text)
        Dim rec As Integer = (CInt(win.lblSampl.Text) + 4) * 4
        Return Enumerable.Range(0, (bytes.Length + rec - 1) \ rec).Select(
            Function(r) Enumerable.Range(0, Math.Min(rec, bytes.Length - r * rec) \ 4).Select(Function(i) BitConverter.ToSingle(bytes, r * rec + i * 4)).ToArray()).ToArray()
    End Function

    ''' <summary>19 records (the readers leave out the last trace), each samples first..63 of its trace.</summary>
    Private Shared Sub HoldsTraces(ByVal win As MainForm, ByVal first As Integer, Optional ByVal pad As Integer = 4)
        Dim recs = Records(win)
        Assert.Equal(19, recs.Length)
        For t As Integer = 0 To 18
            For k As Integer = first To 63
                Assert.Equal(Profiles.Value(t, k), recs(t)(k), 3)   ' be5's decoder makes 0 into 2^-127
            Next
            If t < 18 Then Assert.Equal(New Single(pad - 1) {}, recs(t).Skip(64 + 4 - pad).ToArray())
        Next
    End Sub

    Private Shared Function OpenOne(ByVal path As String) As MainForm
        Return Profiles.Open(TestApp.Main(), path).Single()
    End Function

    <Fact>
    Public Sub GsfWithMarkers()
        Dim win As MainForm = OpenOne(Profiles.Gsf("markers.gsf", 20, 5, 12))
        HoldsTraces(win, 1)
        Assert.Equal(2, PublicSettings.SP_MarkerAm)
        Assert.Equal({32767.0F, 32767.0F, CSng(Profiles.Value(4, 0))}, {Records(win)(5)(0), Records(win)(12)(0), Records(win)(4)(0)})
        Assert.Equal(50, PublicSettings.SP_ScansMeter)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    Private Shared Function Dzt(ByVal name As String, ByVal eightBit As Boolean) As String
        Return Create(name, 1024 + 20 * 64 * If(eightBit, 1, 2),
            Sub(w)
                At(w, 0) : w.Write(If(eightBit, &H7FFUS, &HFFUS)) : At(w, 4) : w.Write(64S) : w.Write(If(eightBit, 8S, 16S))
                At(w, 10) : w.Write(32.0F) : w.Write(40.0F) : w.Write(0.5F) : w.Write(2.0F) : w.Write(64.0F)
                At(w, 32) : w.Write(CUShort(10 << 11 Or 20 << 5 Or 15)) : w.Write(CUShort(40 << 9 Or 3 << 5 Or 15))
                At(w, 44) : w.Write(900S) : w.Write(9S) : At(w, 52) : w.Write(1S) : w.Write(9.0F)
                At(w, 128) : w.Write(CByte(2)) : At(w, 130) : w.Write(10.0F) : w.Write(20.0F)
                At(w, 140) : w.Write(800.0F) : At(w, 146) : w.Write(100.0F) : At(w, 152) : w.Write(8.0F)
                At(w, 900) : w.Write(Encoding.ASCII.GetBytes("DZT notes")) : At(w, 1024)
                For t As Integer = 0 To 19
                    For k As Integer = 0 To 63
                        Dim marker As Boolean = (t = 5 Or t = 12)
                        If eightBit Then
                            w.Write(CByte(If(k = 1, If(marker, 200, 128), k + 96)))
                        Else
                            w.Write(CUShort(If(k = 1, If(marker, &HE800, &H8000), Profiles.Value(t, k) + 32768)))
                        End If
                    Next
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub Dzt16And8BitWithMarkersGainAndText()
        Dim win As MainForm = OpenOne(Dzt("t16.dzt", False))
        Dim recs = Records(win)
        Assert.Equal(19, recs.Length)
        Assert.Equal(CSng(Profiles.Value(3, 2)), recs(3)(1))
        Assert.Equal(CSng(Profiles.Value(3, 63)), recs(3)(62))
        Assert.Equal({0.0F, 32767.0F, 32767.0F}, {recs(4)(0), recs(5)(0), recs(12)(0)})
        Assert.Equal(2, PublicSettings.SP_MarkerAm)
        Assert.Equal({2, 10.0F, 20.0F, 800, 100, 8.0F}, {GSII.RangeGainIndex, GSII.RGArray(1), GSII.RGArray(2), PublicSettings.LP_fr, PublicSettings.HP_fr, PublicSettings.Stacking})
        Assert.Equal("DZT notes", win.txtText.Text)
        Assert.Equal(1000000000.0, PublicSettings.Sp_SampleRate)
        ProfileWindowTests.CloseAll(TestApp.Main())

        win = OpenOne(Dzt("t8.dzt", True))
        recs = Records(win)
        Assert.Equal({128.0F, 72.0F, 0.0F, 0.0F, 31.0F}, {recs(5)(0), recs(5)(1), recs(4)(0), recs(4)(1), recs(4)(63)})
        Assert.Equal(128, PublicSettings.MaxB_y)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    Private Shared Function Samples16(ByVal name As String, ByVal header As Integer, ByVal tag() As Byte) As String
        Return Create(name, 20 * (header + tag.Length + 128),
            Sub(w)
                For t As Integer = 0 To 19
                    At(w, t * (header + tag.Length + 128) + header) : w.Write(tag) : WriteTrace(w, t)
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub MalaFindsItsRadInAFolderWithCapitalsWhateverItsCase()
        Dim rd3 As String = Samples16("DAT_0001.rd3", 0, {})
        IO.File.WriteAllText(IO.Path.ChangeExtension(rd3, ".rad"), "SAMPLES:64" & vbCrLf & "FREQUENCY:1000.000000" & vbCrLf & "DISTANCE INTERVAL:1.500000" & vbCrLf & "TIMEWINDOW:64.000000" & vbCrLf & "START POSITION:0.000000" & vbCrLf)
        Assert.NotEqual(rd3.ToLower(), rd3)
        Dim win As MainForm = OpenOne(rd3)
        HoldsTraces(win, 0)
        Assert.Equal(64, PublicSettings.Time_Range)
        Assert.Equal(1 / 1.5F, PublicSettings.SP_ScansMeter, 4)
        Assert.Equal(1000000000.0, PublicSettings.Sp_SampleRate)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

    Private Shared Function SegY(ByVal name As String, ByVal format As Short, ByVal big As Boolean) As String
        Dim bytes As Integer = If(format = 3, 2, 4)
        Dim word = Function(v As Object) If(big, BigEndian(BitConverter.GetBytes(v)), BitConverter.GetBytes(v))
        Return Create(name, 3600 + 20 * (240 + 64 * bytes),
            Sub(w)
                At(w, 3216) : w.Write(word(1000S)) : At(w, 3220) : w.Write(word(64S)) : At(w, 3224) : w.Write(word(format)) : At(w, 3254) : w.Write(1S)
                For t As Integer = 0 To 19
                    Dim start As Integer = 3600 + t * (240 + 64 * bytes)
                    At(w, start + 80) : w.Write(word(95)) : At(w, start + 114) : w.Write(word(64S)) : w.Write(word(1000S))
                    At(w, start + 240)
                    For k As Integer = 0 To 63
                        Dim v As Short = Profiles.Value(t, k)
                        w.Write(If(format = 3, word(v), If(format = 1, word(Ibm(v)), word(CSng(v)))))
                    Next
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub SegYLittleEndianFormats3And1BigEndianFormats1And5()
        For Each f In {New With {.Name = "le3.sgy", .Format = 3S, .Big = False}, New With {.Name = "le1.segy", .Format = 1S, .Big = False},
                       New With {.Name = "be1.sgy", .Format = 1S, .Big = True}, New With {.Name = "be5.sgy", .Format = 5S, .Big = True}}
            Dim win As MainForm = OpenOne(SegY(f.Name, f.Format, f.Big))
            HoldsTraces(win, 0, If(f.Format = 3, 3, 4))
            Assert.Equal(64, PublicSettings.Time_Range)
            Assert.Equal(If(f.Format = 5, 32767, 3118), PublicSettings.MaxB_y)
            ProfileWindowTests.CloseAll(TestApp.Main())
        Next
    End Sub

    Friend Shared Function Dt1(ByVal name As String, ByVal window As Single) As String
        Return Create(name, 20 * 256,
            Sub(w)
                For t As Integer = 0 To 19
                    At(w, t * 256) : w.Write(CSng(t + 1)) : w.Write(CSng(t)) : w.Write(64.0F)
                    At(w, t * 256 + 20) : w.Write(2.0F) : w.Write(window) : At(w, t * 256 + 32) : w.Write(window)
                    At(w, t * 256 + 128) : WriteTrace(w, t)
                Next
            End Sub)
    End Function

    <Fact>
    Public Sub Dt1WithAndWithoutItsHd()
        ' The upper-case .HD is found, and only it holds the time window
        Dim withHd As String = Dt1("LINE01.DT1", 0)
        IO.File.WriteAllText(IO.Path.ChangeExtension(withHd, ".HD"), "NUMBER OF TRACES   = 20" & vbCrLf & "NUMBER OF PTS/TRC  = 64" & vbCrLf & "TOTAL TIME WINDOW  = 64" & vbCrLf & "STARTING POSITION  = 0" & vbCrLf & "FINAL POSITION     = 10" & vbCrLf)
        For Each path In {withHd, Dt1("nohd.dt1", 64)}
            Dim win As MainForm = OpenOne(path)
            HoldsTraces(win, 0)
            Assert.Equal(64, PublicSettings.Time_Range)
            ' 20 traces over 10 m from the .hd; without it, over the last trace's position, 19
            Assert.Equal(If(path = withHd, 2.0F, 20 / 19.0F), PublicSettings.SP_ScansMeter, 4)
            ProfileWindowTests.CloseAll(TestApp.Main())
        Next
    End Sub

    <Fact>
    Public Sub IdsDt()
        Dim path As String = Create("ids.dt", 2813,
            Sub(w)
                At(w, 120) : w.Write(New Byte() {&H20, &H48, &H15, &H4}) : At(w, 133) : w.Write(64)
                At(w, 155) : w.Write(Encoding.ASCII.GetBytes("..  6.4000E-08"))
                At(w, 173)
                For t As Integer = 0 To 19
                    w.Write(New Byte() {&H52, 0, 0, 0}) : WriteTrace(w, t)
                Next
            End Sub)
        HoldsTraces(OpenOne(path), 0, 3)
        Assert.Equal(64, PublicSettings.Time_Range, 3)
        ProfileWindowTests.CloseAll(TestApp.Main())
    End Sub

End Class
