Module Ini

    ' GetPrivateProfileString and WritePrivateProfileString: kernel32 is not to be had, so the
    ' stand-in in stubs/Kernel32Profile.vb serves them.

    ' Функция возвращает строку из ini-файла
    ' sSection - Ориентир, в котором Windows ищет ключ (ключ-значение)
    ' sKey - ключ, для которого надо найти значение в ini-файле
    ' sDefault - значение, возвращаемое Windows при неспособности найти ключ
    ' sIniFile - ini-файл, из которого будет получена информация

    Function GetFromINI(ByRef sSection As String, ByRef sKey As String, ByRef sDefault As String, ByRef sIniFile As String)
        Dim sTemp As String, nLength As Integer
        ' The buffer is 255 characters, so longer values come back cut short.
        sTemp = New String(Chr(0), 255)
        nLength = GetPrivateProfileString(sSection, sKey, "", sTemp, Len(sTemp), sIniFile)
        ' The text is cut at the first null character the API wrote.
        GetFromINI = Left(sTemp, InStr(sTemp, Chr(0)) - 1)
    End Function

    ' Функция записывает строку в ini-файл, возвращая при этом True
    ' если запись прошла успешно.
    ' sSection - ориентир, в который будет вноситься sKey.
    ' sKey - ключ, в который будет вноситься sValue
    ' sValue - значение, которое будет внесено под ключ sKey
    ' sIniFile - ini-файл, в который производится запись

    Function AddToINI(ByRef sSection As String, ByRef sKey As String, ByRef sValue As String, ByRef sIniFile As String) As Boolean
        Dim nResult As Integer
        ' A nonzero result means the write succeeded. In the Windows API, a null key removes the
        ' whole section and a null value removes the key.
        nResult = WritePrivateProfileString(sSection, sKey, sValue, sIniFile)
        AddToINI = (nResult <> 0)
    End Function

End Module
