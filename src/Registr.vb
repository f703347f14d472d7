''' <summary>
''' Registration dialog: Button1 compares the entered key with one fixed string and, on a match,
''' sets a shared flag, saves it and closes; otherwise it asks for the key again.
''' </summary>
Public Class Registr

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Trim drops leading and trailing spaces, so a key pasted with stray whitespace still
        ' matches.
        If Trim(TextBox1.Text) = "4T-3DH9-GD2-YBJ-DX-3C-SE2-UU-NB9U" Then
            MsgBox("Thank you very much for registering your copy of TormeNo.")
            PublicSettings.Bg = 1

            ' Bg is set first so the save call sees the new value before the form closes.
            MDIParent1.SaveToINI()
            Me.Close()
        Else
            MsgBox("The key you have entered is not valid, please copy and paste the key that was sent to you in the e-mail")
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
