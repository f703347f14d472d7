''' <summary>
''' A form whose title shows the opened file's name; Button1 cancels the load by setting StopLoad,
''' re-enables the main menus and sets NotCorrupted False.
''' </summary>
Public Class dlgImportFile

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        PublicSettings.StopLoad = True
        MDIParent1.MenuStrip.Enabled = True
        MDIParent1.ToolStrip.Enabled = True
        PublicSettings.NotCorrupted = False
    End Sub

    Private Sub dlgImportFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PublicSettings.FileName_noPath = My.Computer.FileSystem.GetName(PublicSettings.OpenFileName)
        Me.Text = "Import   " & PublicSettings.FileName_noPath
        Me.WindowState = FormWindowState.Normal
    End Sub

End Class
