''' <summary>
''' Radar files made as the readers expect them, and opened through
''' File > Open as a user does: the path typed into the open dialog and Open pressed.
''' </summary>
Module Profiles

    Public Function Folder() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "PelmeLin Profiles", "Data" & Process.GetCurrentProcess().Id)
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Sample k of trace t.</summary>
    Public Function Value(ByVal t As Integer, ByVal k As Integer) As Short
        Return CShort(100 * (k - 32) + t)
    End Function

    ''' <summary>A .gsf of the given traces of 64 samples; markers flag the temp records named.</summary>
    Public Function Gsf(ByVal name As String, ByVal traces As Integer, ParamArray markers() As Integer) As String
        Return Gsf(name, traces, AddressOf Value, markers)
    End Function

    Public Function Gsf(ByVal name As String, ByVal traces As Integer, ByVal sample As Func(Of Integer, Integer, Short), ByVal markers() As Integer) As String
        Dim path As String = IO.Path.Combine(Folder(), name)
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            w.Write(New Byte(1498 + traces * 168) {})
            w.Seek(0, IO.SeekOrigin.Begin) : w.Write("gprs".ToCharArray())
            w.Seek(29, IO.SeekOrigin.Begin) : w.Write(CShort(64)) : w.Write(CShort(50)) : w.Write(CShort(25))
            w.Write(64.0F) : w.Write(3.0F) : w.Write(100.0F) : w.Write(9.0F) : w.Write(800.0F) : w.Write(CShort(4))
            w.Seek(70, IO.SeekOrigin.Begin) : w.Write(markers.Length)
            For t As Integer = 0 To traces - 1
                w.Seek(1499 + t * 168, IO.SeekOrigin.Begin)
                For k As Integer = 0 To 63
                    w.Write(sample(t, k))
                Next
            Next
            For Each m As Integer In markers
                w.Seek(1459 + m * 168, IO.SeekOrigin.Begin) : w.Write(CShort(-32767))   ' the 40 bytes before record m
            Next
        End Using
        Return path
    End Function

    ''' <summary>File > Open with the files typed into the dialog; returns the windows it opened.</summary>
    Public Function Open(ByVal parent As MDIParent1, ParamArray paths() As String) As MainForm()
        Dim before As New List(Of Form)(parent.MdiChildren)
        TestApp.WhenShown(Of Form)(Sub() parent.OpenToolStripMenuItem.PerformClick(),
                                   Sub(dialog)
                                       Dim names As ComboBox = FindAll(Of ComboBox)(dialog).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                       names.Text = If(paths.Length = 1, paths(0), """" & String.Join(""" """, paths) & """")
                                       For Each b As Button In FindAll(Of Button)(dialog)
                                           If b.Text = "Open" Then b.PerformClick()
                                       Next
                                   End Sub)
        Return parent.MdiChildren.Where(Function(f) Not before.Contains(f)).Cast(Of MainForm)().ToArray()
    End Function

    Public Function FindAll(Of T As Control)(ByVal root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In root.Controls
            If TypeOf c Is T Then found.Add(DirectCast(c, T))
            found.AddRange(FindAll(Of T)(c))
        Next
        Return found
    End Function
End Module
