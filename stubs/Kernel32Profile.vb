' Stand-in for kernel32's GetPrivateProfileString and WritePrivateProfileString, which are not to be
' had off Windows: the same calls, reading and writing the INI file itself. Only what Ini.vb calls:
' one key of one section.
Module Kernel32Profile

    ''' <summary>
    ''' Puts the key's value (or lpDefault when the file, the section or the key is missing) at the
    ''' start of the buffer, cut to nSize - 1 characters and ended by a null, and returns its length.
    ''' </summary>
    Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = ReadProfile(lpFileName)
        Dim index As Integer = FindKey(lines, lpApplicationName, lpKeyName)
        Dim value As String = If(lpDefault, "")
        If index >= 0 Then value = lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        If value.Length > nSize - 1 Then value = value.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString = value & New String(Chr(0), Math.Max(Len(lpReturnedString) - value.Length, 1))
        Return value.Length
    End Function

    ''' <summary>
    ''' Replaces the key's value, or adds the key at the end of its section, or the section at the
    ''' end of the file. Returns 0 when the file cannot be written.
    ''' </summary>
    Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = ReadProfile(lpFileName)
        Dim entry As String = lpKeyName & "=" & lpString
        Dim index As Integer = FindKey(lines, lpApplicationName, lpKeyName)
        If index >= 0 Then
            lines(index) = entry
        Else
            index = FindSection(lines, lpApplicationName)
            If index < 0 Then
                lines.Add("[" & lpApplicationName & "]")
                index = lines.Count - 1
            End If
            index += 1
            While index < lines.Count AndAlso Not lines(index).TrimStart().StartsWith("[")
                index += 1
            End While
            While lines(index - 1).Trim() = ""
                index -= 1
            End While
            lines.Insert(index, entry)
        End If
        Try
            System.IO.File.WriteAllLines(lpFileName, lines)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function ReadProfile(ByVal fileName As String) As List(Of String)
        If System.IO.File.Exists(fileName) Then Return New List(Of String)(System.IO.File.ReadAllLines(fileName))
        Return New List(Of String)
    End Function

    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        Return lines.FindIndex(Function(l) String.Equals(l.Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The line of the key inside the section, or -1.</summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
        Dim index As Integer = FindSection(lines, section)
        If index < 0 Then Return -1
        For index = index + 1 To lines.Count - 1
            Dim line As String = lines(index).Trim()
            If line.StartsWith("[") Then Exit For
            If line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return index
        Next
        Return -1
    End Function

End Module
