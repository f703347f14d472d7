Imports System.Drawing

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as start.sh does: a copy of the shipped src/AppData named by Mono's registry
''' value HKCU\Volatile Environment\APPDATA, then MDIParent1 (the default instance) shown, which runs
''' its Load; the unregistered splash is dismissed as a user does.
''' </summary>
Module TestApp
    Public ReadOnly Forms As PelmeLin.My.MyProject.MyForms = PelmeLin.My.MyProject.Forms
    Public AppData As String

    Public Function Source(ByVal path As String) As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(dir, "src", "AppData"))
            dir = IO.Path.GetDirectoryName(dir)
        Loop
        Return IO.Path.Combine(dir, path)
    End Function

    Public Function Main() As MDIParent1
        If AppData Is Nothing Then
            AppData = IO.Path.Combine(IO.Path.GetTempPath(), "PelmeLinTests" & Process.GetCurrentProcess().Id)
            My.Computer.FileSystem.CopyDirectory(Source("src/AppData"), AppData, True)
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Volatile Environment").SetValue("APPDATA", AppData)
        End If
        Dim parent As MDIParent1 = Forms.MDIParent1
        If Not parent.Visible Then WhenShown(Of SplashScreen1)(Sub() parent.Show(), Sub(s) s.OK_Button.PerformClick())
        Return parent
    End Function

    ''' <summary>Runs action; when a form of type T shows (a modal dialog), answer(form) is called on it.</summary>
    Public Sub WhenShown(Of T As Form)(ByVal action As Action, ByVal answer As Action(Of T), Optional ByVal messageBox As Boolean = False)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse()
                                       If TypeOf f Is T AndAlso f.Visible AndAlso f.Modal AndAlso (f.GetType().Name = "MessageBoxForm") = messageBox Then
                                           timer.Stop()
                                           answer(DirectCast(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Raises a control's event as the user's action does, e.g. Raise(pic, "OnClick", EventArgs.Empty).</summary>
    Public Sub Raise(ByVal c As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {args})
    End Sub

    ''' <summary>Runs action and answers the message box it shows with OK; returns the message.</summary>
    Public Function MessageOf(ByVal action As Action) As String
        Dim text As String = Nothing
        WhenShown(Of Form)(action, Sub(box)
                                       text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                                       box.DialogResult = DialogResult.OK
                                   End Sub, True)
        Return text
    End Function

    Public Function IniText() As String
        Return IO.File.ReadAllText(IO.Path.Combine(AppData, "PelmeLin_Viewer", "PelmeLin_Viewer.ini"))
    End Function
End Module
