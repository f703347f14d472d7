Imports System.Drawing

''' <summary>
''' Checks the palette dialog opened from the toolbar: its hover frames, its marker on the chosen
''' strip, the repaint of the profile window and the saved choice.
''' </summary>
Public Class PaletteTests

    ''' <summary>Entry n of a shipped palette file: R, G, B from byte 24 + 4n.</summary>
    Private Shared Function PaletteEntry(ByVal name As String, ByVal n As Integer) As Integer
        Dim b() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(TestApp.AppData, "PelmeLin_Viewer", "GPRpal", "PelmeLinPalette", name))
        ' FromArgb with three bytes gives alpha 255, so the value compares directly with
        ' GetPixel(...).ToArgb() on the drawn bitmaps.
        Return Color.FromArgb(b(24 + 4 * n), b(25 + 4 * n), b(26 + 4 * n)).ToArgb()
    End Function

    ''' <summary>Palette (toolbar) with the window active; answer is given the open dialog.</summary>
    Private Shared Sub WithDialog(ByVal parent As MDIParent1, ByVal answer As Action(Of dlgPalette))
        TestApp.WhenShown(Of dlgPalette)(Sub() parent.btnPalette.PerformClick(),
                                         Sub(d)
                                             answer(d)
                                             ' Button1 is clicked only after answer returns, so
                                             ' every check and click in answer runs while the
                                             ' dialog is still open.
                                             d.Button1.PerformClick()
                                         End Sub)
    End Sub

    <Fact>
    Public Sub ClickingAStripRepaintsTheWindowAndIsSaved()
        Dim parent As MDIParent1 = TestApp.Main()
        ' Single() also asserts that opening the file yields exactly one window.
        Dim win As MainForm = Profiles.Open(parent, Profiles.Gsf("palette.gsf", 20)).Single()
        Dim strips() As PictureBox = Nothing
        WithDialog(parent, Sub(d)
                               strips = {d.pal1P, d.pal2P, d.pal3P, d.pal4P, d.pal5P, d.pal6P, d.pal7P, d.pal8P}
                               ' Before any click the marker PictureBox1 sits 2 pixels above and
                               ' left of the first strip.
                               Assert.Equal(New Point(d.pal1P.Left - 2, d.pal1P.Top - 2), d.PictureBox1.Location)
                               For Each strip In strips
                                   ' Raising the protected handlers by name stands in for a real
                                   ' mouse; each strip must show Fixed3D while hovered and return
                                   ' to FixedSingle on leave.
                                   TestApp.Raise(strip, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
                                   Assert.Equal(BorderStyle.Fixed3D, strip.BorderStyle)
                                   TestApp.Raise(strip, "OnMouseLeave", EventArgs.Empty)
                                   Assert.Equal(BorderStyle.FixedSingle, strip.BorderStyle)
                               Next
                               TestApp.Raise(d.pal3P, "OnClick", EventArgs.Empty)
                           End Sub)
        ' trace 0, sample 63 has the amplitude 3100: entry (3100 + 32767) / 32767 * 127 = 139
        Assert.Equal(PaletteEntry("pal3.pal", 139), DirectCast(win.picWattefall.Image, Bitmap).GetPixel(0, 63).ToArgb())
        ' Pixel (0, 0) of picPal2 must carry entry 0 of the newly chosen palette.
        Assert.Equal(PaletteEntry("pal3.pal", 0), DirectCast(win.picPal2.Image, Bitmap).GetPixel(0, 0).ToArgb())
        Assert.Contains("PaN=pal3.pal", TestApp.IniText())
        WithDialog(parent, Sub(d)
                               ' The reopened dialog must mark the saved choice, pal3, not the
                               ' first strip.
                               Assert.Equal(New Point(d.pal3P.Left - 2, d.pal3P.Top - 2), d.PictureBox1.Location)
                               TestApp.Raise(d.pal1P, "OnClick", EventArgs.Empty)
                           End Sub)
        ' Choosing pal1 afterwards must leave PaN reading pal1.pal in the INI text.
        Assert.Contains("PaN=pal1.pal", TestApp.IniText())
        ProfileWindowTests.CloseAll(parent)
    End Sub

End Class
