' Stand-in for shell32's ShellExecute, which is not to be had off Windows: it starts the machine's
' opener, xdg-open (Debian's xdg-utils), with the file or address; an address that begins with
' "www." is handed on as a web address, as ShellExecute opens it. It answers as ShellExecute does,
' above 32 when the opener started and 32 or less (SE_ERR_NOASSOC, 31) when it could not be started.
Module Shell32

    Function ShellExecute(ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
        If lpFile.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then lpFile = "http://" & lpFile
        Try
            Process.Start(New ProcessStartInfo("xdg-open", """" & lpFile & """") With {.UseShellExecute = False})
            Return 33
        Catch ex As Exception
            Return 31
        End Try
    End Function

End Module
