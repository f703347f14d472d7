Imports System.Drawing

Public Class ProfileWindowTests

    <Fact>
    Public Sub OpenShowsTheFirstViewThroughThePalette()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("view.gsf", 20, 5, 12)).Single()
        Dim pic As Bitmap = win.picWattefall.Image
        Assert.Equal(500, pic.Width)
        Assert.Equal(64, pic.Height)
        ' pal1 is a grey ramp: entry n is (n, n, n)
        For Each t In {0, 7, 18}
            For Each k In {1, 20, 63}
                Dim entry As Integer = CInt(Math.Min(Math.Max((Profiles.Value(t, k) + 32767.0F) / 32767.0F * 127, 0), 255))
                Assert.Equal(Color.FromArgb(entry, entry, entry).ToArgb(), pic.GetPixel(t, k).ToArgb())
            Next
        Next
        Assert.Equal(SystemColors.Control.ToArgb(), pic.GetPixel(19, 0).ToArgb())
        Assert.Equal("Amount of scans :20", parent.SpAm.Text)
        Assert.Equal("Amount of markers :2", parent.MaAm.Text)
        Assert.Equal("view.gsf", parent.FileNa.Text)
        win.Close()
    End Sub

End Class
