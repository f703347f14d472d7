''' <summary>
''' Builds a new 256-entry palette file from 16 colors sampled from the user's chosen palette,
''' spread over 16 bands whose boundaries TrN selects, then redraws the B-scan with it.
''' ShowTransformedBscan runs the steps in order: LoadToEdit fills the color arrays and SelColors,
''' FillArray derives band widths and byte positions, CreateTransformed_New writes either solid
''' bands or blended ramps, and ReloadBscs points PalName at the result. Colors_Fun and
''' TwoColors_Fun_Tr take no parameters; they read StartByte, the NewColor and LastColor fields,
''' stepN and FileNum_T, so callers must set these and open the file before each call. Each entry is
''' 4 bytes, with R, G and B at 1-based file positions starting at 25.
''' </summary>
Module Transformed
    ''' <summary>
    ''' Name of the palette inside PalDirAdd that LoadToEdit samples; it must be set before
    ''' ShowTransformedBscan runs.
    ''' </summary>
    Public SelectedFileName_By_User As String
    '------------------
    Private workFile_T As String
    ''' <summary>
    ''' Start color of the current ramp in TwoColors_Fun_Tr, taken from the previously selected
    ''' band.
    ''' </summary>
    Private LastColorR As Byte
    Private LastColorG As Byte
    Private LastColorB As Byte
    ''' <summary>
    ''' Target color: the solid color Colors_Fun paints, or the color a TwoColors_Fun_Tr ramp heads
    ''' toward.
    ''' </summary>
    Private NewColorR As Byte
    Private NewColorG As Byte
    Private NewColorB As Byte
    ''' <summary>
    ''' Number of entries a ramp takes to get from the last color to the new one; each channel's
    ''' difference is divided by it.
    ''' </summary>
    Private stepN As Short
    ''' <summary>
    ''' Band of the last color blended to, 0 until CreatePalette finishes its first ramp.
    ''' </summary>
    Private LastStepIndex As Short
    ''' <summary>
    ''' 1-based file position of the red byte where the next painting call starts; green and blue
    ''' are at +1 and +2.
    ''' </summary>
    Private StartByte As Long
    ''' <summary>
    ''' One flag per band, where 1 marks a color CreatePalette blends to; LoadToEdit sets every flag
    ''' to 1.
    ''' </summary>
    Private SelColors() As Short
    '---------------------
    Private R_Array_Tr(15) As Byte
    Private G_Array_Tr(15) As Byte
    Private B_Array_Tr(15) As Byte
    ''' <summary>
    ''' Width of each band in palette entries, set by FillArray from the boundary table.
    ''' </summary>
    Private IndexPal_Tr(15) As Short
    ''' <summary>
    ''' 17 boundaries in entry numbers, from 0 to 256; band i covers PosIndPal_Tr(i) up to
    ''' PosIndPal_Tr(i + 1) - 1.
    ''' </summary>
    Private PosIndPal_Tr(16) As Short
    ''' <summary>
    ''' File position of the red byte at the middle entry of each band, where CreatePalette starts
    ''' each ramp.
    ''' </summary>
    Private StartBY_Tr(15) As Short
    Private StartBY_Tr16(15) As Short
    ''' <summary>
    ''' Header bytes CreateFilePalette_tr writes at position 1 of each new palette; indices 0 to 23
    ''' are set.
    ''' </summary>
    Private HederArray(24) As Byte
    ''' <summary>The palette file that Colors_Fun and TwoColors_Fun_Tr write to.</summary>
    Private FileNum_T As Integer
    '-----------------------------------------
    Sub ShowTransformedBscan()
        ' The order matters: each step reads module fields the earlier ones fill, and the palette
        ' file is closed before ReloadBscs points PalName at it.
        LoadToEdit()
        FillArray()
        CreateTransformed_New()
        ReloadBscs()
    End Sub
    ''' <summary>
    ''' Opens the user's palette and copies one sample color per band into the channel arrays, then
    ''' marks every band as selected.
    ''' </summary>
    Private Sub LoadToEdit()
        Dim Filenumber As Integer = FreeFile()
        ' FileGet positions are 1-based; the first entry's red byte is at position 25.
        FileOpen(Filenumber, PalDirAdd & "\" & SelectedFileName_By_User, OpenMode.Binary)
        Dim fLength As Long = LOF(Filenumber)
        Dim EndByte As Long = fLength - 1
        Dim r(EndByte) As Byte
        FileGet(Filenumber, r, 1)
        Dim por(15) As Short
        Dim i As Short
        '-----------
        Dim HexPoz As Short
        Dim HexVal As Byte
        '--------------------------
        ReDim SelColors(15)
        For i = 0 To 15
            SelColors(i) = 0
        Next
        For i = 0 To 15
            SelColors(i) = 1    'creating new selection of colors

            ' FillArray later overwrites this with the width that TrN gives.
            IndexPal_Tr(i) = 16
            ' Samples are 16 entries (64 bytes) apart: i = 1 reads from 25 + 64 = 89, entry 16.
            ' The last sample comes from entry 255 instead (25 + 64 * 16 - 4 = 1045), so the top
            ' color of the source palette is kept.
            If i = 15 Then HexPoz = 25 + 64 * (i + 1) - 4 Else HexPoz = 25 + 64 * (i)
            FileGet(Filenumber, HexVal, HexPoz)
            R_Array_Tr(i) = HexVal
            HexPoz = HexPoz + 1
            FileGet(Filenumber, HexVal, HexPoz)
            G_Array_Tr(i) = HexVal
            HexPoz = HexPoz + 1
            FileGet(Filenumber, HexVal, HexPoz)
            B_Array_Tr(i) = HexVal

            SelColors(i) = 1    'creating new selection of colors
        Next
        FileClose(Filenumber)
    End Sub
    ''' <summary>
    ''' Picks one of eight fixed boundary tables by TrN, then derives the band widths and both sets
    ''' of start positions. If TrN is none of 0 to 7, the boundaries keep the previous call's
    ''' values, or all zeros on the first call.
    ''' </summary>
    Sub FillArray()
        ' TrN = 0 gives 16 equal bands of 16 entries each.
        If TrN = 0 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 16
            PosIndPal_Tr(2) = 32
            PosIndPal_Tr(3) = 48
            PosIndPal_Tr(4) = 64
            PosIndPal_Tr(5) = 80
            PosIndPal_Tr(6) = 96
            PosIndPal_Tr(7) = 112
            PosIndPal_Tr(8) = 128
            PosIndPal_Tr(9) = 144
            PosIndPal_Tr(10) = 160
            PosIndPal_Tr(11) = 176
            PosIndPal_Tr(12) = 192
            PosIndPal_Tr(13) = 208
            PosIndPal_Tr(14) = 224
            PosIndPal_Tr(15) = 240
            PosIndPal_Tr(16) = 256
        End If
        '-------
        If TrN = 1 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 30
            PosIndPal_Tr(2) = 56
            PosIndPal_Tr(3) = 78
            PosIndPal_Tr(4) = 96
            PosIndPal_Tr(5) = 110
            PosIndPal_Tr(6) = 120
            PosIndPal_Tr(7) = 126
            PosIndPal_Tr(8) = 128
            PosIndPal_Tr(9) = 132
            PosIndPal_Tr(10) = 138
            PosIndPal_Tr(11) = 148
            PosIndPal_Tr(12) = 162
            PosIndPal_Tr(13) = 180
            PosIndPal_Tr(14) = 200
            PosIndPal_Tr(15) = 226
            PosIndPal_Tr(16) = 256
        End If
        '-------
        If TrN = 2 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 58
            PosIndPal_Tr(2) = 90
            PosIndPal_Tr(3) = 108
            PosIndPal_Tr(4) = 118
            PosIndPal_Tr(5) = 122
            PosIndPal_Tr(6) = 126
            PosIndPal_Tr(7) = 128
            PosIndPal_Tr(8) = 130
            PosIndPal_Tr(9) = 132
            PosIndPal_Tr(10) = 134
            PosIndPal_Tr(11) = 136
            PosIndPal_Tr(12) = 140
            PosIndPal_Tr(13) = 148
            PosIndPal_Tr(14) = 166
            PosIndPal_Tr(15) = 198
            PosIndPal_Tr(16) = 256
        End If
        '--------------
        If TrN = 3 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 8
            PosIndPal_Tr(2) = 18
            PosIndPal_Tr(3) = 28
            PosIndPal_Tr(4) = 38
            PosIndPal_Tr(5) = 50
            PosIndPal_Tr(6) = 66
            PosIndPal_Tr(7) = 82
            PosIndPal_Tr(8) = 128
            PosIndPal_Tr(9) = 174
            PosIndPal_Tr(10) = 192
            PosIndPal_Tr(11) = 208
            PosIndPal_Tr(12) = 218
            PosIndPal_Tr(13) = 230
            PosIndPal_Tr(14) = 240
            PosIndPal_Tr(15) = 246
            PosIndPal_Tr(16) = 256
        End If
        '--------------
        If TrN = 4 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 4
            PosIndPal_Tr(2) = 8
            PosIndPal_Tr(3) = 14
            PosIndPal_Tr(4) = 18
            PosIndPal_Tr(5) = 26
            PosIndPal_Tr(6) = 36
            PosIndPal_Tr(7) = 56
            PosIndPal_Tr(8) = 128
            PosIndPal_Tr(9) = 202
            PosIndPal_Tr(10) = 220
            PosIndPal_Tr(11) = 230
            PosIndPal_Tr(12) = 238
            PosIndPal_Tr(13) = 244
            PosIndPal_Tr(14) = 250
            PosIndPal_Tr(15) = 254
            PosIndPal_Tr(16) = 256
        End If
        '--------------
        If TrN = 5 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 64
            PosIndPal_Tr(2) = 80
            PosIndPal_Tr(3) = 88
            PosIndPal_Tr(4) = 96
            PosIndPal_Tr(5) = 104
            PosIndPal_Tr(6) = 112
            PosIndPal_Tr(7) = 120
            PosIndPal_Tr(8) = 128
            PosIndPal_Tr(9) = 136
            PosIndPal_Tr(10) = 144
            PosIndPal_Tr(11) = 152
            PosIndPal_Tr(12) = 160
            PosIndPal_Tr(13) = 168
            PosIndPal_Tr(14) = 176
            PosIndPal_Tr(15) = 192
            PosIndPal_Tr(16) = 256
        End If
        '--------------
        If TrN = 6 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 128
            PosIndPal_Tr(2) = 136
            PosIndPal_Tr(3) = 146
            PosIndPal_Tr(4) = 152
            PosIndPal_Tr(5) = 162
            PosIndPal_Tr(6) = 170
            PosIndPal_Tr(7) = 178
            PosIndPal_Tr(8) = 188
            PosIndPal_Tr(9) = 196
            PosIndPal_Tr(10) = 204
            PosIndPal_Tr(11) = 212
            PosIndPal_Tr(12) = 222
            PosIndPal_Tr(13) = 230
            PosIndPal_Tr(14) = 238
            PosIndPal_Tr(15) = 248
            PosIndPal_Tr(16) = 256
        End If
        '-------------
        If TrN = 7 Then
            PosIndPal_Tr(0) = 0
            PosIndPal_Tr(1) = 10
            PosIndPal_Tr(2) = 16
            PosIndPal_Tr(3) = 26
            PosIndPal_Tr(4) = 34
            PosIndPal_Tr(5) = 42
            PosIndPal_Tr(6) = 52
            PosIndPal_Tr(7) = 60
            PosIndPal_Tr(8) = 68
            PosIndPal_Tr(9) = 76
            PosIndPal_Tr(10) = 86
            PosIndPal_Tr(11) = 94
            PosIndPal_Tr(12) = 102
            PosIndPal_Tr(13) = 110
            PosIndPal_Tr(14) = 120
            PosIndPal_Tr(15) = 128
            PosIndPal_Tr(16) = 256
        End If
        '-------------
        '-----------------
        Dim i As Short
        Dim SumIndex As Short = 0
        ' Each width is the gap between neighboring boundaries, so the widths add up to the last
        ' boundary minus the first, 256 in every table.
        For i = 0 To 15
            IndexPal_Tr(i) = PosIndPal_Tr(i + 1) - PosIndPal_Tr(i)
            SumIndex = SumIndex + IndexPal_Tr(i)
            ' The red byte of band i's first entry, where the flat path paints from.
            StartBY_Tr16(i) = 25 + PosIndPal_Tr(i) * 4
        Next

        '------------------
        StartBY_Tr(0) = 25
        ' Each band middle is 25 plus 4 bytes for every entry before the band plus half the band's
        ' width. With TrN = 0, band 0 gives 25 + 8 * 4 = 57 and band 1 gives 25 + 64 + 32 = 121.
        ' The / is floating division, rounded when stored in the Short, so an odd width would have
        ' its half rounded.
        StartBY_Tr(0) = StartBY_Tr(0) + IndexPal_Tr(0) / 2 * 4
        '---
        StartBY_Tr(1) = 25 + +IndexPal_Tr(0) * 4
        StartBY_Tr(1) = StartBY_Tr(1) + IndexPal_Tr(1) / 2 * 4
        StartBY_Tr(2) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4
        StartBY_Tr(2) = StartBY_Tr(2) + IndexPal_Tr(2) / 2 * 4
        StartBY_Tr(3) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4
        StartBY_Tr(3) = StartBY_Tr(3) + IndexPal_Tr(3) / 2 * 4
        StartBY_Tr(4) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4
        StartBY_Tr(4) = StartBY_Tr(4) + IndexPal_Tr(4) / 2 * 4
        StartBY_Tr(5) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4
        StartBY_Tr(5) = StartBY_Tr(5) + IndexPal_Tr(5) / 2 * 4
        StartBY_Tr(6) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4
        StartBY_Tr(6) = StartBY_Tr(6) + IndexPal_Tr(6) / 2 * 4
        StartBY_Tr(7) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4
        StartBY_Tr(7) = StartBY_Tr(7) + IndexPal_Tr(7) / 2 * 4
        StartBY_Tr(8) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4
        StartBY_Tr(8) = StartBY_Tr(8) + IndexPal_Tr(8) / 2 * 4
        StartBY_Tr(9) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4
        StartBY_Tr(9) = StartBY_Tr(9) + IndexPal_Tr(9) / 2 * 4
        StartBY_Tr(10) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4
        StartBY_Tr(10) = StartBY_Tr(10) + IndexPal_Tr(10) / 2 * 4
        StartBY_Tr(11) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4 + +IndexPal_Tr(10) * 4
        StartBY_Tr(11) = StartBY_Tr(11) + IndexPal_Tr(11) / 2 * 4
        StartBY_Tr(12) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4 + +IndexPal_Tr(10) * 4 + +IndexPal_Tr(11) * 4
        StartBY_Tr(12) = StartBY_Tr(12) + IndexPal_Tr(12) / 2 * 4
        StartBY_Tr(13) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4 + +IndexPal_Tr(10) * 4 + +IndexPal_Tr(11) * 4 + +IndexPal_Tr(12) * 4
        StartBY_Tr(13) = StartBY_Tr(13) + IndexPal_Tr(13) / 2 * 4
        StartBY_Tr(14) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4 + +IndexPal_Tr(10) * 4 + +IndexPal_Tr(11) * 4 + +IndexPal_Tr(12) * 4 + +IndexPal_Tr(13) * 4
        StartBY_Tr(14) = StartBY_Tr(14) + IndexPal_Tr(14) / 2 * 4
        StartBY_Tr(15) = 25 + +IndexPal_Tr(0) * 4 + +IndexPal_Tr(1) * 4 + +IndexPal_Tr(2) * 4 + +IndexPal_Tr(3) * 4 + +IndexPal_Tr(4) * 4 + +IndexPal_Tr(5) * 4 + +IndexPal_Tr(6) * 4 + +IndexPal_Tr(7) * 4 + +IndexPal_Tr(8) * 4 + +IndexPal_Tr(9) * 4 + +IndexPal_Tr(10) * 4 + +IndexPal_Tr(11) * 4 + +IndexPal_Tr(12) * 4 + +IndexPal_Tr(13) * 4 + +IndexPal_Tr(14) * 4
        StartBY_Tr(15) = StartBY_Tr(15) + IndexPal_Tr(15) / 2 * 4
    End Sub
    ''' <summary>
    ''' PCA = 16 selects 16 solid bands; any other value blends between band middles.
    ''' </summary>
    Private Sub CreateTransformed_New()
        If PCA = 16 Then
            Create16Pal()
        Else
            CreatePalette()
        End If
    End Sub
    ''' <summary>
    ''' Paints each band's color from its first entry through the last entry. Bands go in ascending
    ''' order, so band i + 1 overwrites everything from its own start onward and each band ends up
    ''' solid. With TrN = 0 and i = 3, painting starts at 25 + 48 * 4 = 217.
    ''' </summary>
    Private Sub Create16Pal()
        ' The system temp file is moved into GPR_temp under the same name, but
        ' CreateFilePalette_tr then sets workFile_T to its own path, so the file opened below is
        ' the one that routine creates.
        workFile_T = My.Computer.FileSystem.GetTempFileName
        Dim NewName As String
        Dim WorkName As String = My.Computer.FileSystem.GetName(workFile_T)
        NewName = GPR_temp & "\" & WorkName
        System.IO.File.Move(workFile_T, NewName)        'Переименование 
        workFile_T = NewName
        '-----------------------
        CreateFilePalette_tr()
        ' Открываем новый файл 
        Dim Filenumber As Integer = FreeFile()     ' Возвращаем свободный номер файла.
        ' Binary mode opens the existing file without truncating it, so the header just written
        ' stays in place.
        FileOpen(Filenumber, workFile_T, OpenMode.Binary)      ' Создание файла.
        FileNum_T = Filenumber
        Dim i As Short
        For i = 0 To 15
            StartByte = StartBY_Tr16(i)
            NewColorR = R_Array_Tr(i)
            NewColorG = G_Array_Tr(i)
            NewColorB = B_Array_Tr(i)
            ' Colors_Fun and TwoColors_Fun_Tr write through FileNum_T, the file opened here.
            Colors_Fun()
        Next
        FileClose(Filenumber)
    End Sub
    ''' <summary>
    ''' Writes one ramp per selected band. Each ramp starts at the middle of the previously selected
    ''' band, with that band's color, and heads for the next selected color over stepN entries.
    ''' Entries before the middle of band 0 are never painted here.
    ''' </summary>
    Private Sub CreatePalette()
        workFile_T = My.Computer.FileSystem.GetTempFileName
        Dim NewName As String
        Dim WorkName As String = My.Computer.FileSystem.GetName(workFile_T)
        NewName = GPR_temp & "\" & WorkName
        System.IO.File.Move(workFile_T, NewName)        'Переименование 
        workFile_T = NewName
        '---------------------
        CreateFilePalette_tr()
        ' Открываем новый файл 
        Dim Filenumber As Integer = FreeFile()     ' Возвращаем свободный номер файла.
        FileOpen(Filenumber, workFile_T, OpenMode.Binary)      ' Создание файла.
        FileNum_T = Filenumber
        '----------------
        Dim LastIndex As Short
        Dim i As Short
        LastColorR = R_Array_Tr(0)
        LastColorG = G_Array_Tr(0)
        LastColorB = B_Array_Tr(0)
        ' Shows the first sample color and waits for the user to close the box before any ramp is
        ' written.
        MsgBox(CStr(LastColorR) & " " & CStr(LastColorG) & "  " & CStr(LastColorB))
        '------------------------------------
        StartByte = StartBY_Tr(0)
        LastStepIndex = 0
        Dim pred As Short

        For i = 1 To 15
            ' pred = 2 halves both end widths when the previous band is selected, which after
            ' LoadToEdit is every time; with pred = 1 the full widths would count.
            If SelColors(i - 1) = 1 Then pred = 2 Else pred = 1
            If SelColors(i) = 1 Then
                NewColorR = R_Array_Tr(i)
                NewColorG = G_Array_Tr(i)
                NewColorB = B_Array_Tr(i)
                '
                If LastStepIndex = 0 And i = 15 Then stepN = 256
                '
                If LastStepIndex = 0 And i < 15 Then
                    ' First ramp: no band is selected before band i, so the ramp starts from band
                    ' 0. For i = 1 the loop runs from 1 to -1 and adds nothing.
                    stepN = 0
                    For LastIndex = 1 To i - 2
                        stepN = stepN + IndexPal_Tr(LastIndex)
                    Next
                    ' stepN is how many entries the blend spends getting from the last color to
                    ' the new one: half of each neighboring band. With TrN = 0, each call gives
                    ' 8 + 8 = 16, the gap between neighboring band middles.
                    stepN = stepN + IndexPal_Tr(0) / pred + IndexPal_Tr(i) / pred
                End If
                ' With consecutive selections LastStepIndex is i - 1, so the loop from i to i - 2
                ' is empty and stepN is half of each band. With TrN = 1 and i = 8 this is 2/2 +
                ' 4/2 = 3, the 12-byte gap between band middles 533 and 545.
                If LastStepIndex > 0 And i < 15 Then
                    stepN = 0
                    For LastIndex = LastStepIndex + 1 To i - 2
                        stepN = stepN + IndexPal_Tr(LastIndex)
                    Next
                    stepN = stepN + IndexPal_Tr(LastStepIndex) / pred + IndexPal_Tr(i) / pred
                End If
                ' For band 15 the width of band 14 is used on both sides, so with every band
                ' selected stepN = IndexPal_Tr(14): 16 for TrN = 0 and 26 for TrN = 1.
                If LastStepIndex > 0 And i = 15 Then
                    stepN = 0
                    For LastIndex = LastStepIndex + 1 To 13
                        stepN = stepN + IndexPal_Tr(LastIndex)
                    Next
                    stepN = stepN + IndexPal_Tr(LastStepIndex) / pred + IndexPal_Tr(14) / pred
                End If
                ' The ramp is written from StartByte through the last entry; the next pass
                ' restarts at this band's middle and overwrites whatever ran past it.
                TwoColors_Fun_Tr()
                ' Band i becomes the origin of the next ramp, starting at its middle with its own
                ' color.
                StartByte = StartBY_Tr(i)
                LastColorR = R_Array_Tr(i)
                LastColorG = G_Array_Tr(i)
                LastColorB = B_Array_Tr(i)
                LastStepIndex = i
            End If
        Next
        FileClose(Filenumber)
    End Sub
    ''' <summary>
    ''' Paints one solid color over every entry from StartByte to the end of the palette, one
    ''' channel at a time. Only the R, G and B bytes are written; the fourth byte of each entry is
    ''' left as it is.
    ''' </summary>
    Private Sub Colors_Fun()                         'перекраска массива пикселей
        Dim iByte As Byte
        Dim i As Short
        ' 1045, 1046 and 1047 are the R, G and B bytes of entry 255, the last entry.
        For i = StartByte To 1045 Step 4
            iByte = NewColorR
            FilePut(FileNum_T, iByte, i)
        Next
        For i = StartByte + 1 To 1046 Step 4
            iByte = NewColorG
            FilePut(FileNum_T, iByte, i)
        Next
        For i = StartByte + 2 To 1047 Step 4
            iByte = NewColorB
            FilePut(FileNum_T, iByte, i)
        Next
    End Sub
    ''' <summary>
    ''' Replaces any earlier t.pal under TransformPath with a file holding only the header and
    ''' leaves workFile_T naming it; the painting routines then open that path and fill in the
    ''' entries.
    ''' </summary>
    Private Sub CreateFilePalette_tr()
        Dim FilNumb As Integer
        '---------------------------
        'прописываем заголовок новой палитры
        Dim zn As String
        zn = "52"
        ' Each byte is parsed from a two-digit hex string through the "&H" prefix, and every value
        ' fits in a Byte.
        HederArray(0) = CInt("&H" & zn)
        zn = "49"
        HederArray(1) = CInt("&H" & zn)
        zn = "46"
        HederArray(2) = CInt("&H" & zn)
        HederArray(3) = CInt("&H" & zn)
        zn = "10"
        HederArray(4) = CInt("&H" & zn)
        zn = "04"
        HederArray(5) = CInt("&H" & zn)
        zn = "00"
        HederArray(6) = CInt("&H" & zn)
        HederArray(7) = CInt("&H" & zn)
        zn = "50"
        HederArray(8) = CInt("&H" & zn)
        zn = "41"
        HederArray(9) = CInt("&H" & zn)
        zn = "4C"
        HederArray(10) = CInt("&H" & zn)
        zn = "20"
        HederArray(11) = CInt("&H" & zn)
        zn = "64"
        HederArray(12) = CInt("&H" & zn)
        zn = "61"
        HederArray(13) = CInt("&H" & zn)
        zn = "74"
        HederArray(14) = CInt("&H" & zn)
        zn = "61"
        HederArray(15) = CInt("&H" & zn)
        zn = "04"
        HederArray(16) = CInt("&H" & zn)
        HederArray(17) = CInt("&H" & zn)
        zn = "00"
        HederArray(18) = CInt("&H" & zn)
        HederArray(19) = CInt("&H" & zn)
        HederArray(20) = CInt("&H" & zn)
        zn = "03"
        HederArray(21) = CInt("&H" & zn)
        zn = "00"
        HederArray(22) = CInt("&H" & zn)
        zn = "01"
        HederArray(23) = CInt("&H" & zn)
        '-------------------------------------------------------
        ' Создаем дублирующий файл для экспермента с помощью функции FreeFile.
        workFile_T = TransformPath & "t.pal"

        ' Проверяем наличие временного файла
        If System.IO.File.Exists(workFile_T) Then
            System.IO.File.Delete(workFile_T)
        End If
        FilNumb = FreeFile()
        ' Открываем новый файл 
        FileOpen(FilNumb, workFile_T, OpenMode.Binary)        ' Создание файла.
        ' The header goes in from position 1, ahead of the entries that start at 25.
        FilePut(FilNumb, HederArray, 1)
        FileClose(FilNumb)
    End Sub
    ''' <summary>
    ''' Writes a linear ramp per channel from the last color toward the new one, moving slag / stepN
    ''' per entry from StartByte to the last entry. For example, red going from 200 to 40 with stepN
    ''' = 16 gives slagF = 10, so it writes 200, 190, 180 and so on, and reaches 40 sixteen entries
    ''' later at the next band middle.
    ''' </summary>
    Private Sub TwoColors_Fun_Tr()                     ' плавное изменение интенсивности 
        Dim iByte As Byte
        Dim i As Short
        Dim CurrentColor As Single
        Dim slag As Short
        Dim slagF As Single        ' Single for reducing 
        If LastColorR > NewColorR Then
            slag = LastColorR - NewColorR
            ' A zero stepN makes slagF infinite, so the channel drops to 0 right after its first
            ' entry.
            slagF = slag / stepN
            CurrentColor = LastColorR
            For i = StartByte To 1045 Step 4
                ' Assigning the Single to a Byte rounds it to the nearest whole value, with ties
                ' going to the even value.
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                ' The ramp does not stop at the new color; it runs on to the last entry, and the
                ' clamp holds it at 0 or 255 so the Byte conversion never overflows.
                If CurrentColor - slagF < 0 Then CurrentColor = 0 Else CurrentColor = CurrentColor - slagF
            Next
        End If
        If LastColorR < NewColorR Then
            slag = NewColorR - LastColorR
            slagF = slag / stepN
            CurrentColor = LastColorR
            For i = StartByte To 1045 Step 4
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                If CurrentColor + slagF > 255 Then CurrentColor = 255 Else CurrentColor = CurrentColor + slagF
            Next
        End If
        ' When the channel is unchanged no step is needed, so it is written flat and stepN is
        ' never divided by.
        If LastColorR = NewColorR Then
            For i = StartByte To 1045 Step 4
                iByte = LastColorR
                FilePut(FileNum_T, iByte, i)
            Next
        End If
        '---
        If LastColorG > NewColorG Then
            slag = LastColorG - NewColorG
            slagF = slag / stepN
            CurrentColor = LastColorG
            For i = StartByte + 1 To 1046 Step 4
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                If CurrentColor - slagF < 0 Then CurrentColor = 0 Else CurrentColor = CurrentColor - slagF
            Next
        End If
        If LastColorG < NewColorG Then
            slag = NewColorG - LastColorG
            slagF = slag / stepN
            CurrentColor = LastColorG
            For i = StartByte + 1 To 1046 Step 4
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                If CurrentColor + slagF > 255 Then CurrentColor = 255 Else CurrentColor = CurrentColor + slagF
            Next
        End If
        If LastColorG = NewColorG Then
            For i = StartByte + 1 To 1046 Step 4
                iByte = LastColorG
                FilePut(FileNum_T, iByte, i)
            Next
        End If
        '---
        If LastColorB > NewColorB Then
            slag = LastColorB - NewColorB
            slagF = slag / stepN
            CurrentColor = LastColorB
            For i = StartByte + 2 To 1047 Step 4
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                If CurrentColor - slagF < 0 Then CurrentColor = 0 Else CurrentColor = CurrentColor - slagF
            Next
        End If
        If LastColorB < NewColorB Then
            slag = NewColorB - LastColorB
            slagF = slag / stepN
            CurrentColor = LastColorB
            For i = StartByte + 2 To 1047 Step 4
                iByte = CurrentColor
                FilePut(FileNum_T, iByte, i)
                If CurrentColor + slagF > 255 Then CurrentColor = 255 Else CurrentColor = CurrentColor + slagF
            Next
        End If
        If LastColorB = NewColorB Then
            For i = StartByte + 2 To 1047 Step 4
                iByte = LastColorB
                FilePut(FileNum_T, iByte, i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Makes the new palette current through PalName. Only when SelectedFormTag is a MainForm does
    ''' it also redraw the palette bitmap and rebuild and redraw the B-scan; for any other tag, only
    ''' PalName changes.
    ''' </summary>
    Private Sub ReloadBscs()
        PalName = workFile_T
        If TypeOf SelectedFormTag Is MainForm Then
            Dim selForm As MainForm = SelectedFormTag
            selForm.RedrawPalBMP()

            Dim all As Long
            ' BscanArray is resized to match the form's scan dimensions before the B-scan arrays
            ' are rebuilt with the new palette.
            all = selForm.lblSampl.Text * selForm.lblScansBscan.Text
            ' The labels' text is converted to numbers implicitly, so non-numeric text makes the
            ' multiplication throw. ReDim with upper bound all gives all + 1 elements.
            ReDim BscanArray(all)
            ' When ScansBscan exceeds Sp_Amount, CreatBscan_Array_Cort builds the array; otherwise
            ' CreatBscan_Array does. Either one runs before GorBMP and DrawBMP_Paletter draw.
            If ScansBscan > Sp_Amount Then selForm.CreatBscan_Array_Cort() Else selForm.CreatBscan_Array()
            selForm.GorBMP()
            selForm.DrawBMP_Paletter()
        End If
    End Sub
End Module
