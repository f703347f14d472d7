Imports System.Drawing

Public Class PrintTests

    <Fact>
    Public Sub PrintWritesOnePageOfTheProfileInItsPalette()
        ' CUPS-PDF writes into the PDF folder in the home that the system names for the printing user
        Dim home As String = IO.File.ReadAllLines("/etc/passwd").Select(Function(l) l.Split(":"c)).First(Function(f) f(0) = Environment.UserName)(5)
        Dim pdfDir As String = IO.Path.Combine(home, "PDF")
        Dim before As New List(Of String)(If(IO.Directory.Exists(pdfDir), IO.Directory.GetFiles(pdfDir), {}))
        Dim parent As MDIParent1 = TestApp.Main()
        ' the first half of the traces at full scale (white in pal1), the rest at its negative (black)
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("print.gsf", 40, Function(t, k) If(t < 20, 32000S, -32000S), {})).Single()
        TestApp.WhenShown(Of Form)(Sub() parent.PrintToolStripMenuItem.PerformClick(),
                                   Sub(dialog)
                                       Profiles.FindAll(Of Button)(dialog).First(Function(b) b.Text = "OK").PerformClick()
                                   End Sub)
        Dim pdf As String = Nothing
        For i As Integer = 1 To 60
            If IO.Directory.Exists(pdfDir) Then pdf = IO.Directory.GetFiles(pdfDir, "*.pdf").FirstOrDefault(Function(f) Not before.Contains(f))
            If pdf IsNot Nothing AndAlso New IO.FileInfo(pdf).Length > 0 Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(pdf)
        Threading.Thread.Sleep(1000)
        Dim png As String = IO.Path.Combine(Profiles.Folder(), "page")
        Process.Start("pdftoppm", "-r 50 -png """ & pdf & """ """ & png & """").WaitForExit()
        Dim pages() As String = IO.Directory.GetFiles(Profiles.Folder(), "page*.png")
        Assert.Single(pages)
        Using page As New Bitmap(pages(0))
            ' the middle row, landscape A4 with 1-inch margins: the page's 38 traces (the last of the
            ' 39 from the start trace on is not drawn) fill the width inside the margins, 20 white, 18 black
            Dim row As Integer = page.Height \ 2
            Dim black() As Integer = Enumerable.Range(0, page.Width).Where(Function(x) page.GetPixel(x, row).GetBrightness() < 0.1).ToArray()
            Dim inch As Double = page.Width / 11.69
            Dim edge As Double = inch + (page.Width - 2 * inch) * 20 / 38
            Assert.InRange(black.First(), edge - 8, edge + 8)
            Assert.InRange(black.Last(), page.Width - inch - 8, page.Width - inch + 8)
            Assert.Equal(black.Length, black.Last() - black.First() + 1)
            Assert.True(page.GetPixel(CInt(inch) + 5, row).GetBrightness() > 0.9)
        End Using
        ProfileWindowTests.CloseAll(parent)
    End Sub

    <Fact>
    Public Sub CancelPrintsNothing()
        Dim parent As MDIParent1 = TestApp.Main()
        Profiles.Open(parent, Profiles.Gsf("cancel.gsf", 20))
        Dim jobs As String = CupsJobs()
        TestApp.WhenShown(Of Form)(Sub() parent.PrintToolStripMenuItem.PerformClick(),
                                   Sub(dialog) Profiles.FindAll(Of Button)(dialog).First(Function(b) b.Text = "Cancel").PerformClick())
        Threading.Thread.Sleep(2000)
        Assert.Equal(jobs, CupsJobs())
        Assert.True(parent.Visible And parent.MenuStrip.Enabled)
        ProfileWindowTests.CloseAll(parent)
    End Sub

    ''' <summary>How many jobs CUPS has taken so far.</summary>
    Private Shared Function CupsJobs() As String
        Dim lpstat As New Process With {.StartInfo = New ProcessStartInfo("sh", "-c ""lpstat -W all -o | wc -l""") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        lpstat.Start()
        Return lpstat.StandardOutput.ReadToEnd().Trim()
    End Function

End Class
