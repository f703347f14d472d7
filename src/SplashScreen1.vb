Public Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load, MyBase.VisibleChanged
        lblVersion.Text = "Version " & PublicSettings.VertionNr
    End Sub

    ''' <summary>
    ''' Setting DialogResult ends the modal display; Close would not end it under Mono once the
    ''' form has been the framework's splash screen.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, MyBase.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
