Module Point_Comma
    Public Str_sourse As String
    Public Sing_result As Single
    Sub Point_Comma_Apply()
        Dim res_Str As String
        ' Str_sourse must be set before calling.
        res_Str = Str_sourse.Replace(",", ".")
        ' Parses with the point as the decimal separator whatever the culture; unparsable text
        ' throws FormatException.
        Sing_result = Single.Parse(res_Str, Globalization.CultureInfo.InvariantCulture)
    End Sub

End Module
