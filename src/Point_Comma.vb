Module Point_Comma
    Public Str_sourse As String
    Public Sing_result As Single
    Sub Point_Comma_Apply()
        Dim res_Str As String
        ' Str_sourse must be set before calling.
        res_Str = Str_sourse.Replace(",", ".")
        ' Parses by current culture; unparsable text throws InvalidCastException.
        Sing_result = res_Str
    End Sub

End Module
