Imports System.Drawing

Public Class ProfileWindowTests

    Private Shared Function Entry(ByVal t As Integer, ByVal k As Integer) As Integer
        Dim n As Integer = CInt(Math.Min(Math.Max((Profiles.Value(t, k) + 32767.0F) / 32767.0F * 127, 0), 255))
        Return Color.FromArgb(n, n, n).ToArgb()   ' pal1 is a grey ramp: entry n is (n, n, n)
    End Function

    ''' <summary>The picture's column x shows trace t.</summary>
    Private Shared Sub ShowsTrace(ByVal win As MainForm, ByVal x As Integer, ByVal t As Integer)
        Dim pic As Bitmap = win.picWattefall.Image
        ' Rows 1, 20 and 63 span the 64-sample height. Row 0 is left out because sample 0 of a
        ' record can hold a marker flag instead of the trace's value (see
        ' ReaderTests.GsfWithMarkers).
        For Each k In {1, 20, 63}
            Assert.Equal(Entry(t, k), pic.GetPixel(x, k).ToArgb())
        Next
    End Sub

    ''' <summary>
    ''' All tests share the one default MDIParent1, so each test ends by closing its child windows.
    ''' Closing also frees each window's slot and its temp file, as the last test checks.
    ''' </summary>
    Public Shared Sub CloseAll(ByVal parent As MDIParent1)
        For Each f As Form In parent.MdiChildren
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub OpenShowsTheFirstViewThroughThePalette()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("view.gsf", 20, 5, 12)).Single()
        Dim pic As Bitmap = win.picWattefall.Image
        ' The picture has one column per trace across a 500-trace view, and one row for each of
        ' the 64 samples that Gsf writes.
        Assert.Equal(New Size(500, 64), pic.Size)
        ShowsTrace(win, 0, 0)
        ShowsTrace(win, 19, 19)
        ' Only 20 traces exist, so column 20 onward keeps the control background colour.
        Assert.Equal(SystemColors.Control.ToArgb(), pic.GetPixel(20, 0).ToArgb())
        Assert.Equal("Amount of scans :20", parent.SpAm.Text)
        Assert.Equal("Amount of markers :2", parent.MaAm.Text)
        Assert.Equal("view.gsf", parent.FileNa.Text)
        CloseAll(parent)
    End Sub

    <Fact>
    Public Sub ScrollAndPlaybackDrawFromTheScrollPosition()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("long.gsf", 520)).Single()
        ' 520 records in the temp file: the last full view starts at 20
        Assert.Equal(0, win.HS.Minimum)
        ' The scroll range ends at 520 - 500 = 20, where the last full 500-trace view starts.
        Assert.Equal(20, win.HS.Maximum)
        win.HS.Value = 7
        ' The handler is called directly after Value is set, so the view is redrawn from position
        ' 7. Column 0 then shows trace 7, and column 499 shows 7 + 499 = 506.
        win.HS_Change()
        ShowsTrace(win, 0, 7)
        ShowsTrace(win, 499, 506)

        ' Playing forward runs to the end of the range, so the last column shows trace 20 + 499 =
        ' 519. The buttons are enabled again once the run is over.
        parent.tbFramG.PerformClick()
        Assert.Equal(20, win.HS.Value)
        ShowsTrace(win, 499, 519)
        Assert.True(parent.tbFramG.Enabled And parent.tbBackG.Enabled And parent.btnLastG.Enabled)
        parent.btnFastBackG.PerformClick()
        Assert.Equal(0, win.HS.Value)
        ShowsTrace(win, 0, 0)
        parent.btnFastEndG.PerformClick()
        Assert.Equal(20, win.HS.Value)
        ' Stepping back from 20 lands on the scroll minimum, 0.
        parent.tbBackG.PerformClick()
        Assert.Equal(0, win.HS.Value)
        parent.btnLastG.PerformClick()
        Assert.Equal(20, win.HS.Value)
        ShowsTrace(win, 0, 20)
        parent.btnFirstG.PerformClick()
        Assert.Equal(0, win.HS.Value)
        ShowsTrace(win, 0, 0)
        CloseAll(parent)
    End Sub

    <Fact>
    Public Sub StopHaltsARun()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("run.gsf", 1600)).Single()
        ' Stop is clicked while the run draws its first step
        Dim clickStop As EventHandler = Sub() If win.HS.Value > 0 Then parent.tbStopG.PerformClick()
        ' The handler is attached only around this one click, so later value changes in the test
        ' don't press Stop.
        AddHandler win.HS.ValueChanged, clickStop
        parent.tbFramG.PerformClick()
        RemoveHandler win.HS.ValueChanged, clickStop
        ' With 1600 traces the range ends at 1100. A value of 500 therefore means the run stopped
        ' after one step of a view width instead of reaching the end.
        Assert.Equal(500, win.HS.Value)
        Assert.True(parent.tbFramG.Enabled And parent.btnFirstG.Enabled)
        CloseAll(parent)
    End Sub

    <Fact>
    Public Sub PictureClickShowsTraceTimeAndDistance()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("click.gsf", 20)).Single()
        Dim pic As PictureBox = win.picWattefall
        ' X is half of the width less 2, plus 2, and Y is half the height. The expected time is
        ' computed from this same Y, so the check holds for any picture height.
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, (pic.Width - 2) \ 2 + 2, pic.Height \ 2, 0)
        TestApp.Raise(pic, "OnMouseDown", args)
        ' the middle of the picture: trace 250 of 500, half of 64 ns, 250 traces at 50 a metre
        Assert.StartsWith("Trace Nr 250  ,Time(nS) " & Format(args.Y * 64 / pic.Height, "##.#") & " ,Distance 5", parent.tstTraceNr.Text)
        CloseAll(parent)
    End Sub

    <Fact>
    Public Sub HorizontalScaleSwitchesTheRulerToDistanceAndBack()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("scale.gsf", 20)).Single()
        Dim ruler = Function()
                        ' The ruler is drawn to a bitmap and saved as BMP bytes in Base64, so two
                        ' drawings can be compared as plain strings.
                        Dim b As New Bitmap(win.G_Ruler.Width, win.G_Ruler.Height)
                        win.G_Ruler.DrawToBitmap(b, New Rectangle(Point.Empty, b.Size))
                        Dim ms As New IO.MemoryStream()
                        b.Save(ms, Imaging.ImageFormat.Bmp)
                        Return Convert.ToBase64String(ms.ToArray())
                    End Function
        Dim traces As String = ruler()
        ' Each click toggles GSet. The first sets 0 and redraws the ruler by distance; the second
        ' sets 1 and must give back exactly the first drawing.
        parent.btMscan.PerformClick()
        Assert.Equal(0, PublicSettings.GSet)
        Assert.NotEqual(traces, ruler())
        parent.btMscan.PerformClick()
        Assert.Equal(1, PublicSettings.GSet)
        Assert.Equal(traces, ruler())
        CloseAll(parent)
    End Sub

    <Fact>
    Public Sub ActivatingAWindowMakesItsFileCurrentAndClosingFreesItsSlot()
        Dim parent As MDIParent1 = TestApp.Main()
        ' With two paths, Open types them quoted and space-separated, so both windows open from
        ' one dialog. b.gsf has 30 traces and one marker, so its values differ from a.gsf's.
        Dim wins() As MainForm = Profiles.Open(parent, Profiles.Gsf("a.gsf", 20), Profiles.Gsf("b.gsf", 30, 3))
        Assert.Equal(2, wins.Length)
        Assert.Equal(2, PublicSettings.m_ChildFormNumber)
        Dim a As MainForm = wins.Single(Function(w) w.Text = "a.gsf")
        a.Activate()
        Assert.Equal(20, PublicSettings.Sp_Amount)
        ' Sp_Amount is cleared so the next checks prove that the cascade re-activates a and
        ' reloads its values.
        PublicSettings.Sp_Amount = 0
        parent.CascadeToolStripMenuItem.PerformClick()
        Assert.Same(a, PublicSettings.SelectedFormTag)
        Assert.Equal(20, PublicSettings.Sp_Amount)
        ' a.gsf has no markers, so 0 here shows that b's one marker was not kept.
        Assert.Equal(0, PublicSettings.SP_MarkerAm)
        Assert.EndsWith("a.gsf", PublicSettings.OpenFileName)
        Assert.Equal("Amount of scans :20", parent.SpAm.Text)
        ' The temp path is read before Close, while the window still exists.
        Dim temp As String = a.lblTempF.Text
        a.Close()
        Assert.Equal(1, PublicSettings.m_ChildFormNumber)
        Assert.False(IO.File.Exists(temp))
        CloseAll(parent)
        Assert.Equal(0, PublicSettings.m_ChildFormNumber)
    End Sub

End Class
