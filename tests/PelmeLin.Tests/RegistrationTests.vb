''' <summary>
''' Opens the registration dialog from the RG item and enters a made-up key. It checks that the key
''' is refused with a message while the dialog stays visible, and that the unregistered flag and the
''' ini file are unchanged.
''' </summary>
Public Class RegistrationTests

    <Fact>
    Public Sub AWrongKeyIsRefusedAndTheDialogStaysOpen()
        Dim parent As MDIParent1 = TestApp.Main()
        Dim ini As String = TestApp.IniText()
        Dim message As String = Nothing
        Dim stillOpen As Boolean
        TestApp.WhenShown(Of Registr)(Sub() parent.RG.PerformClick(),
                                      Sub(d)
                                          Assert.NotNull(d.BackgroundImage)
                                          d.TextBox1.Text = "AAAA-BBBB-CCCC"
                                          ' Visibility is read after the message box is answered,
                                          ' so it shows the dialog outlived the refusal.
                                          message = TestApp.MessageOf(Sub() d.Button1.PerformClick())
                                          stillOpen = d.Visible
                                          d.Button2.PerformClick()
                                      End Sub)
        Assert.StartsWith("The key you have entered is not valid", message)
        Assert.True(stillOpen)
        Assert.Equal("0", PublicSettings.Bg)
        Assert.Equal(ini, TestApp.IniText())
    End Sub

End Class
