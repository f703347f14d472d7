''' <summary>
''' Starts the program and checks what its start reads: palette names, the unregistered state and
''' the About text. Settings changed before Exit must be saved to the ini and read by the next
''' start, and the ini helpers read missing keys as empty while replacing keys in place.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartReadsPaletteNamesAndUnregisteredState()
        Dim parent As MDIParent1 = TestApp.Main()
        Assert.True(parent.IsMdiContainer)
        Assert.Equal("pal1.pal", PublicSettings.PaN)
        Assert.Equal("pal8.pal", PublicSettings.Pal8N)
        Assert.Equal("0", PublicSettings.Bg)
        Assert.True(parent.RG.Available)
        Assert.Contains("PelmeLin_Viewer\GPRpal\PelmeLinPalette\", PublicSettings.PalName)
    End Sub

    <Fact>
    Public Sub AboutNamesTheVersionAndClosesWithOK()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim shown As String = Nothing
        TestApp.WhenShown(Of dlgAbout)(Sub() parent.AboutToolStripMenuItem.PerformClick(),
                                      Sub(d)
                                          shown = d.lblTitle.Text & " " & d.lblVersion.Text
                                          d.OK_Button.PerformClick()
                                      End Sub)
        Assert.Equal("PelmeLin® Viewer Version 1.3.6", shown)
    End Sub

    <Fact>
    Public Sub ExitSavesSettingsThatTheNextStartReads()
        Dim parent As MDIParent1 = TestApp.Main()
        PublicSettings.Pal8N = "pal7.pal"
        parent.ExitToolStripMenuItem.PerformClick()
        Assert.True(parent.IsDisposed)
        Assert.Contains("Pal8N=pal7.pal", TestApp.IniText())
        Assert.DoesNotContain("Pal8N=pal8.pal", TestApp.IniText())
        PublicSettings.Pal8N = ""
        ' The disposed default instance is replaced by a new MDIParent1, whose Load reads Pal8N
        ' back from the ini.
        TestApp.Main()
        Assert.Equal("pal7.pal", PublicSettings.Pal8N)
        PublicSettings.Pal8N = "pal8.pal"
        ' The original name is restored and saved, so later tests read the shipped settings.
        Forms.MDIParent1.SaveToINI()
    End Sub

    <Fact>
    Public Sub IniReadsMissingKeysAsEmptyAndAddsNewOnes()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "pelmelin-ini-test.ini")
        ' The file is deleted first, so the first read meets a missing file.
        IO.File.Delete(path)
        Assert.Equal("", Ini.GetFromINI("Gen", "PaN", "", path))
        Assert.True(Ini.AddToINI("Gen", "PaN", "a.pal", path))
        Assert.True(Ini.AddToINI("Other", "Bg", "1", path))
        Assert.True(Ini.AddToINI("Gen", "Pal1N", "b.pal", path))
        ' Adding PaN again replaces its value in place, which keeps it ahead of Pal1N in the file.
        Assert.True(Ini.AddToINI("Gen", "PaN", "c.pal", path))
        ' Keys are looked up only within their section, so Bg under Other is not found in Gen.
        Assert.Equal("", Ini.GetFromINI("Gen", "Bg", "", path))
        Assert.Equal("1", Ini.GetFromINI("Other", "Bg", "", path))
        Assert.Equal("c.pal", Ini.GetFromINI("Gen", "PaN", "", path))
        Assert.Equal({"[Gen]", "PaN=c.pal", "Pal1N=b.pal", "[Other]", "Bg=1"}, IO.File.ReadAllLines(path))
    End Sub

End Class
