''' <summary>
''' Loads a binary trace file into a temporary file of Single records. Read_IDS_files stores the
''' file length, and GetInfo then scans the header for byte signatures to find the samples per
''' trace, a time range built from a text number with an exponent, and the offset of the first
''' trace. SampComp rounds the sample count down to a multiple of four, and DoZON converts each
''' trace. zon_samples and StartByte carry GetInfo's results into DoZON, so the calls must run in
''' that order. If the header fails, DoZON is never reached and MyTmpFile is cleared.
''' </summary>
Module IDS

    Public zon_samples As Int16

    Private StartByte As Long
    Private SingInt() As Int16
    Private SingArray() As Single

    Public Sub Read_IDS_files()

        Dim count As Integer
        count = FreeFile()

        FileOpen(count, PublicSettings.OpenFileRealPath, OpenMode.Binary)
        ' Sp_Size is the file length in bytes, and every header scan below stops 10 bytes short of
        ' it.
        PublicSettings.Sp_Size = LOF(count)
        FileClose(count)

        GetInfo()

    End Sub

    Private Sub GetInfo()

        Dim b As Byte
        Dim ind As Integer
        Dim l1 As Long
        Dim l2 As Long
        Dim l3 As Long

        Dim aaa(7) As Byte
        Dim d As Single

        Dim v As String
        Dim v1 As Integer
        Dim v2 As String

        Dim samp As Integer

        Dim i As Integer
        Dim a(3) As Byte

        ind = FreeFile()
        ' A header field that does not convert ends the load at GetInfo_Error as a corrupted file.
        On Error GoTo GetInfo_Error
        FileOpen(ind, PublicSettings.OpenFileRealPath, OpenMode.Binary)

        'get samples on zond
        For l2 = 100 To PublicSettings.Sp_Size - 10
            FileGet(ind, a, l2)
            If a(0) = 32 And a(1) = 72 And a(2) = 21 And a(3) = 4 Then Exit For
        Next l2
        ' The sample count is read as a 4-byte Integer 13 bytes after the signature starts; a
        ' value above 32767 overflows the Int16 and goes to GetInfo_Error.
        l1 = l2 + 13
        FileGet(ind, samp, l1)
        zon_samples = samp

        'get zond time range
        l3 = l1 + 22

        'find third "." signature
        i = 0
        ' If fewer than three bytes equal 46, the loop runs out and l2 ends just past Sp_Size -
        ' 10.
        For l2 = l3 To PublicSettings.Sp_Size - 10
            FileGet(ind, a, l2)
            If a(0) = 46 Then
                i += 1
                If i = 3 Then Exit For
            End If
        Next l2

        'get calibration value for the zero
        l1 = l2 - 2
        ' The buffer holds 8 bytes starting two before the third '.', but only the first 7 form
        ' the mantissa text.
        FileGet(ind, aaa, l1)
        v = ""
        For l2 = 0 To 6
            v = v & CStr(Chr(aaa(l2)))
        Next l2

        'change calibration value if necessary
        For l2 = l1 To l1 + 20
            FileGet(ind, b, l2)
            If Chr(b) = "E" Then
                l3 = l2
                Exit For
            End If
        Next l2
        v2 = ""
        For l2 = l3 + 1 To l3 + 3
            FileGet(ind, b, l2)
            v2 = v2 & CStr(Chr(b))
        Next l2

        FileGet(ind, b, l3)
        If Chr(b) = "-" Then v2 = -1 * CDbl(v2)
        If Chr(b) = "+" Then v1 = 1
        ' For example, v = "12.5000" and the three characters after E are "-09": CDbl gives -9, so
        ' d = 12.5 * 1e-9 * 1e9 = 12.5.
        d = CSng(Val(v) * (10 ^ CDbl(v2)) * 10 ^ 9)

        'write variables
        PublicSettings.Time_Range = d

        'find start for the first trace
        For l2 = l3 To PublicSettings.Sp_Size - 10
            FileGet(ind, a, l2)
            If a(0) = 82 And a(1) = 0 And a(2) = 0 And a(3) = 0 Then
                StartByte = l2 + 4
                Exit For
            End If
            If a(0) = 82 And a(1) = 55 And a(2) = 0 And a(3) = 0 Then
                StartByte = l2 + 4
                Exit For
            End If
            If a(0) = 82 And a(1) = 56 And a(2) = 0 And a(3) = 0 Then
                StartByte = l2 + 4
                Exit For
            End If
            If a(0) = 82 And a(1) = 57 And a(2) = 0 And a(3) = 0 Then
                StartByte = l2 + 4
                Exit For
            End If
        Next l2

        FileClose(ind)
        ' From here on, errors, including those in DoZON, no longer go to GetInfo_Error.
        On Error GoTo 0

        'count amount of traces: whole ones only, the first from its 4-byte marker at StartByte - 4
        PublicSettings.Sp_Amount = CInt((PublicSettings.Sp_Size - StartByte + 5) \ (zon_samples * 2 + 4))

        'compensation "samples" in samples
        SampComp()

        DoZON()
        Exit Sub
GetInfo_Error:
        MsgBox("File corrupted!", MsgBoxStyle.Critical, "PelmeLin®")
        PublicSettings.NotCorrupted = False
        PublicSettings.MyTmpFile = ""
        FileClose(ind)
    End Sub

    Private Sub SampComp()

        ' For example, 514 samples give 128.5 quarters, so Sp_Samples becomes 512 and DoZON drops
        ' the last two samples of each trace.
        If (zon_samples / 4) = Fix(zon_samples / 4) Then PublicSettings.Sp_Samples = zon_samples
        If (zon_samples / 4) <> Fix(zon_samples / 4) Then
            Dim res As Int16
            res = Fix(zon_samples / 4)
            PublicSettings.Sp_Samples = res * 4
        End If

    End Sub

    Private Sub DoZON()

        Dim der As Long
        Dim ss As Single

        Dim lll As Long
        Dim lb, i1, j As Long
        Dim ind0, ind1 As Integer

        ' Each source trace takes lll + 4 bytes: 2 bytes per sample plus its 4-byte marker. With
        ' 512 samples, trace j starts at StartByte + 1028 * j.
        lll = zon_samples * 2
        ReDim SingInt(zon_samples - 1)

        MDIParent1.PrBar.Minimum = 0
        MDIParent1.PrBar.Maximum = PublicSettings.Sp_Amount + 1
        MDIParent1.PrBar.Value = 1
        MDIParent1.PrBar.Visible = True

        ind0 = FreeFile()
        FileOpen(ind0, PublicSettings.OpenFileRealPath, OpenMode.Binary)
        ind1 = FreeFile()
        FileOpen(ind1, PublicSettings.MyTmpFile, OpenMode.Binary)

        lb = 1
        For j = 0 To PublicSettings.Sp_Amount - 1
            Application.DoEvents()
            ' DoEvents lets the UI set StopLoad, and stopping leaves only the traces already
            ' written in the temp file.
            If PublicSettings.StopLoad = True Then Exit For

            MDIParent1.PrBar.Value = j + 1

            i1 = StartByte + (lll + 4) * j
            FileGet(ind0, SingInt, i1)

            ' Sp_Samples + 4 Singles, so the FilePut below writes a whole record, padding included.
            ReDim PublicSettings.GeoDataArray(PublicSettings.Sp_Samples + 3)
            For der = 0 To (PublicSettings.Sp_Samples - 1)
                ss = SingInt(der)
                PublicSettings.GeoDataArray(der) = ss
            Next der

            FilePut(ind1, PublicSettings.GeoDataArray, lb)
            ' Each output record takes (Sp_Samples + 4) * 4 bytes, so with 512 samples the records
            ' start at bytes 1, 2065, 4129 and so on.
            lb = (PublicSettings.Sp_Samples + 4) * 4 + lb

            MDIParent1.PrBar.Value = j
        Next j

        MDIParent1.PrBar.Visible = False

        FileClose(New Integer() {ind0})
        FileClose(New Integer() {ind1})

        'settings
        PublicSettings.MaxB_y = 32767
        PublicSettings.min_y = 32768
        PublicSettings.DConst = 6

    End Sub

End Module
