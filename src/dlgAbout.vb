''' <summary>
''' The About box names the program and its version, as the splash screen does, and OK closes it.
''' </summary>
Public Class dlgAbout
    Inherits SplashScreen1

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About PelmeLin® Viewer"
    End Sub

End Class
