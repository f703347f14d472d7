' Rebuilds a 256-entry palette file as a set of colour ramps between 16 source colours.
' ReadPalette, LoadToEdit_PT or GetColors first load the 16 colours into the shared R/G/B arrays,
' and FillArray_PT turns the chosen curve into band widths and start bytes. DoGradient, or
' GetColors when PCA is 256, then opens the file, lets StartEnd fill it with colour 0 and calls
' TwoColors_Fun once per selected colour. Each call writes from the middle of the previous
' colour's band to the end of the file. All routines pass data through the module's public fields,
' so the loaders and FillArray_PT must run before a rebuild. Colour entries are four bytes each
' and begin at file byte 25, after the fixed header that CreateFilePalette_transform writes.
Imports System.IO

Module PaletteTransform

    ''' <summary>
    ''' DoGradient opens this path for the rebuild; ReadPalette sets it to the file it has just
    ''' loaded.
    ''' </summary>
    Public workFile_PT As String 'pal da editare
    Public workFile_noTransform As String
    Public workFile_Transform As String
    ''' <summary>
    ''' ReadPalette fills this with the whole palette file, so index 0 holds file byte 1.
    ''' </summary>
    Public EditFileContenc() As Byte

    ''' <summary>
    ''' Colour the current ramp starts from; after each ramp the callers replace it with the colour
    ''' just reached.
    ''' </summary>
    Public LastColorR, LastColorG, LastColorB As Byte
    ''' <summary>
    ''' Colour the current ramp heads towards; each channel is ramped on its own.
    ''' </summary>
    Public NewColorR, NewColorG, NewColorB As Byte
    ''' <summary>
    ''' The loaders set entries 0 to 15 to 1.
    ''' </summary>
    Public ColorSelected(16) As Short
    Public EditFileName As String
    ''' <summary>
    ''' Width of each of the 16 bands, counted in palette entries; ReadPalette and LoadToEdit_PT
    ''' reset every width to 16.
    ''' </summary>
    Public IndexPal(15) As Short
    ''' <summary>
    ''' File byte of the red channel at the middle of each band, where a ramp starting from that
    ''' colour begins.
    ''' </summary>
    Public StartBY(15) As Short 'valore reale inizio colore
    ''' <summary>
    ''' File byte of the red channel of each band's first entry; with 16-wide bands, band 1 starts
    ''' at 25 + 16 * 4 = 89.
    ''' </summary>
    Public StartBY16(15) As Short 'valore inizio colore array xx16
    ''' <summary>
    ''' Number of entries a ramp takes to get from the Last colour to the New colour; it must be set
    ''' before each TwoColors_Fun call.
    ''' </summary>
    Private stepN As Short
    ''' <summary>
    ''' Red byte of the first entry that Colors_Fun or TwoColors_Fun writes; it must be 25 + 4n so
    ''' that the +1 and +2 offsets land on green and blue.
    ''' </summary>
    Public StartByte As Short
    ''' <summary>
    ''' Seventeen entry positions for the chosen curve; consecutive differences give the band
    ''' widths, and the last position is 296 in every table.
    ''' </summary>
    Public PosIndPal(16) As Short 'serve per indicare la posizuione colore Red
    ''' <summary>
    ''' A 1 marks a colour that takes part in the rebuild; the loaders ReDim it to 16 entries and
    ''' set every entry to 1.
    ''' </summary>
    Public SelColors() As Short
    ''' <summary>
    ''' The 16 source colours, one channel per array, filled by the loaders and read by the ramp
    ''' routines.
    ''' </summary>
    Public R_Array(15) As Byte
    Public G_Array(15) As Byte
    Public B_Array(15) As Byte

    Public TrFileName As String
    Private OpenPalName As String
    ''' <summary>
    ''' Header bytes that CreateFilePalette_transform writes at the start of a new palette file.
    ''' </summary>
    Public HederArray(24) As Byte
    ''' <summary>
    ''' Index of the colour the current ramp starts from; 0 means no ramp has been written after the
    ''' start colour.
    ''' </summary>
    Public LastStepIndex As Short
    ''' <summary>The palette file that the colour routines write to; DoGradient and GetColors set it.</summary>
    Public FileNum_PT As Integer

    ''' <summary>
    ''' Writes a flat colour, not a ramp, so stepN and the Last colour play no part here.
    ''' </summary>
    Public Sub Colors_Fun()
        Dim Color As Byte
        Dim J As Short
        ' Writes to file FileNum_PT. Fills every entry from StartByte to entry 255 with the new
        ' colour.
        For J = StartByte To 1045 Step 4
            Color = NewColorR
            FilePut(FileNum_PT, Color, J)
        Next
        For J = StartByte + 1 To 1046 Step 4
            Color = NewColorG
            FilePut(FileNum_PT, Color, J)
        Next
        For J = StartByte + 2 To 1047 Step 4
            Color = NewColorB
            FilePut(FileNum_PT, Color, J)
        Next
    End Sub

    ''' <summary>
    ''' Writes a linear ramp per channel from the Last colour towards the New colour over stepN
    ''' entries, starting at StartByte and running on to the end of the file. The ramp keeps going
    ''' past the target until the next call overwrites the tail from its own StartByte, so colours
    ''' must be handled in ascending order. Writes to file FileNum_PT.
    ''' </summary>
    Public Sub TwoColors_Fun()
        Dim Color As Byte
        Dim J As Short
        Dim Step1 As Single
        Dim colorGrad As Short
        Dim gradp As Single
        'YELLOW
        If LastColorR > NewColorR Then
            ' Example: Last red 200, New red 100, stepN 32 gives Step1 = 3.125, so the written
            ' values run 200, 197, 194 and reach 100 on the 33rd entry.
            colorGrad = LastColorR - NewColorR
            ' The "/" operator divides in floating point, so a stepN of 0 gives infinity and the
            ' channel reaches the clamp right after the first entry.
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorR
            For J = StartByte To 1045 Step 4
                ' Math.Round rounds halves to the nearest even number before the value is narrowed
                ' to a Byte; the clamps below keep it within 0 to 255.
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                ' Once past the target the ramp keeps falling, and this clamp stops it at 0
                ' instead of letting the Byte conversion overflow.
                If gradp - Step1 < 0 Then
                    gradp = 0
                Else
                    gradp = gradp - Step1
                End If
            Next
        End If
        If LastColorR < NewColorR Then 'YELLOW
            colorGrad = NewColorR - LastColorR
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorR
            For J = StartByte To 1045 Step 4
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                If gradp + Step1 > 255 Then
                    gradp = 255
                Else
                    gradp = gradp + Step1
                End If
            Next
        End If
        ' Equal channels give a flat run; no step is computed, so stepN is not used.
        If LastColorR = NewColorR Then
            For J = StartByte To 1045 Step 4
                Color = LastColorR
                FilePut(FileNum_PT, Color, J)
            Next
        End If
        'FINE YELLOW
        If LastColorG > NewColorG Then 'GREEN
            colorGrad = LastColorG - NewColorG
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorG
            ' Red stops at 1045, green at 1046 and blue at 1047, the bytes of entry 255.
            For J = StartByte + 1 To 1046 Step 4
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                If gradp - Step1 < 0 Then
                    gradp = 0
                Else
                    gradp = gradp - Step1
                End If
            Next
        End If
        If LastColorG < NewColorG Then
            colorGrad = NewColorG - LastColorG
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorG
            For J = StartByte + 1 To 1046 Step 4
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                If gradp + Step1 > 255 Then
                    gradp = 255
                Else
                    gradp = gradp + Step1
                End If
            Next
        End If
        If LastColorG = NewColorG Then
            For J = StartByte + 1 To 1046 Step 4
                Color = LastColorG
                FilePut(FileNum_PT, Color, J)
            Next
        End If
        'FINE GREEN
        If LastColorB > NewColorB Then
            colorGrad = LastColorB - NewColorB
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorB
            For J = StartByte + 2 To 1047 Step 4
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                If gradp - Step1 < 0 Then
                    gradp = 0
                Else
                    gradp = gradp - Step1
                End If
            Next
        End If

        If LastColorB < NewColorB Then 'blue
            colorGrad = NewColorB - LastColorB
            Step1 = CSng(colorGrad / stepN)
            gradp = LastColorB
            For J = StartByte + 2 To 1047 Step 4
                Color = Math.Round(gradp)
                FilePut(FileNum_PT, Color, J)
                If gradp + Step1 > 255 Then
                    gradp = 255
                Else
                    gradp = gradp + Step1
                End If
            Next
        End If
        If LastColorB = NewColorB Then
            For J = StartByte + 2 To 1047 Step 4
                Color = LastColorB
                FilePut(FileNum_PT, Color, J)
            Next
        End If
    End Sub

    Public Sub FillArray_PT()
        ' Each TrN value from 0 to 7 picks one curve; any other value leaves PosIndPal as it was,
        ' so the widths below come from the previous values.
        If PublicSettings.TrN = 0 Then 'tavola sulla destra
            PosIndPal(0) = 0
            PosIndPal(1) = 16
            PosIndPal(2) = 32
            PosIndPal(3) = 48
            PosIndPal(4) = 64
            PosIndPal(5) = 80
            PosIndPal(6) = 96
            PosIndPal(7) = 112
            PosIndPal(8) = 128
            PosIndPal(9) = 144
            PosIndPal(10) = 160
            PosIndPal(11) = 176
            PosIndPal(12) = 192
            PosIndPal(13) = 208
            PosIndPal(14) = 224
            PosIndPal(15) = 240
            ' The last band runs from entry 240 to 296, so here it is 56 wide while the other 15
            ' bands are 16 wide.
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 1 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 30
            PosIndPal(2) = 56
            PosIndPal(3) = 78
            PosIndPal(4) = 96
            PosIndPal(5) = 110
            PosIndPal(6) = 120
            PosIndPal(7) = 126
            PosIndPal(8) = 128
            PosIndPal(9) = 132
            PosIndPal(10) = 138
            PosIndPal(11) = 148
            PosIndPal(12) = 162
            PosIndPal(13) = 180
            PosIndPal(14) = 200
            PosIndPal(15) = 226
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 2 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 58
            PosIndPal(2) = 90
            PosIndPal(3) = 108
            PosIndPal(4) = 118
            PosIndPal(5) = 122
            PosIndPal(6) = 126
            PosIndPal(7) = 128
            PosIndPal(8) = 130
            PosIndPal(9) = 132
            PosIndPal(10) = 134
            PosIndPal(11) = 136
            PosIndPal(12) = 140
            PosIndPal(13) = 148
            PosIndPal(14) = 166
            PosIndPal(15) = 198
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 3 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 8
            PosIndPal(2) = 18
            PosIndPal(3) = 28
            PosIndPal(4) = 38
            PosIndPal(5) = 50
            PosIndPal(6) = 66
            PosIndPal(7) = 82
            PosIndPal(8) = 128
            PosIndPal(9) = 174
            PosIndPal(10) = 192
            PosIndPal(11) = 208
            PosIndPal(12) = 218
            PosIndPal(13) = 230
            PosIndPal(14) = 240
            PosIndPal(15) = 246
            PosIndPal(16) = 296
        End If 'fine nn(3)
        If PublicSettings.TrN = 4 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 4
            PosIndPal(2) = 8
            PosIndPal(3) = 14
            PosIndPal(4) = 18
            PosIndPal(5) = 26
            PosIndPal(6) = 36
            PosIndPal(7) = 56
            PosIndPal(8) = 128
            PosIndPal(9) = 202
            PosIndPal(10) = 220
            PosIndPal(11) = 230
            PosIndPal(12) = 238
            PosIndPal(13) = 244
            PosIndPal(14) = 250
            PosIndPal(15) = 254
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 5 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 64
            PosIndPal(2) = 80
            PosIndPal(3) = 88
            PosIndPal(4) = 96
            PosIndPal(5) = 104
            PosIndPal(6) = 112
            PosIndPal(7) = 120
            PosIndPal(8) = 128
            PosIndPal(9) = 136
            PosIndPal(10) = 144
            PosIndPal(11) = 152
            PosIndPal(12) = 160
            PosIndPal(13) = 168
            PosIndPal(14) = 176
            PosIndPal(15) = 192
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 6 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 128
            PosIndPal(2) = 136
            PosIndPal(3) = 146
            PosIndPal(4) = 152
            PosIndPal(5) = 162
            PosIndPal(6) = 170
            PosIndPal(7) = 178
            PosIndPal(8) = 188
            PosIndPal(9) = 196
            PosIndPal(10) = 204
            PosIndPal(11) = 212
            PosIndPal(12) = 222
            PosIndPal(13) = 230
            PosIndPal(14) = 238
            PosIndPal(15) = 248
            PosIndPal(16) = 296
        End If
        If PublicSettings.TrN = 7 Then
            PosIndPal(0) = 0
            PosIndPal(1) = 10
            PosIndPal(2) = 16
            PosIndPal(3) = 26
            PosIndPal(4) = 34
            PosIndPal(5) = 42
            PosIndPal(6) = 52
            PosIndPal(7) = 60
            PosIndPal(8) = 68
            PosIndPal(9) = 76
            PosIndPal(10) = 86
            PosIndPal(11) = 94
            PosIndPal(12) = 102
            PosIndPal(13) = 110
            PosIndPal(14) = 120
            PosIndPal(15) = 128
            PosIndPal(16) = 296
        End If
        'CALCOLA INDICE 
        Dim K As Short
        Dim J As Short
        K = 0
        ' Every position in the tables is even, so every width is even and the half-widths used
        ' below are whole numbers.
        For J = 0 To 15 Step 1
            IndexPal(J) = PosIndPal(J + 1) - PosIndPal(J)
            K = K + IndexPal(J)
        Next
        ' Byte 25 is the red byte of palette entry 0, the first byte after the header.
        StartBY16(0) = 25
        ' The band middle is half the width in entries, times 4 bytes; for a 16-wide band 0 this
        ' gives 25 + 32 = 57, which is entry 8.
        StartBY(0) = StartBY16(0) + (IndexPal(0) / 2 * 4)
        ' Each band start adds the bytes of all earlier bands, 4 per entry, to byte 25.
        StartBY16(1) = 25 + IndexPal(0) * 4
        StartBY(1) = StartBY16(1) + (IndexPal(1) / 2 * 4)
        StartBY16(2) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4
        StartBY(2) = StartBY16(2) + (IndexPal(2) / 2 * 4)
        StartBY16(3) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4
        StartBY(3) = StartBY16(3) + (IndexPal(3) / 2 * 4)
        StartBY16(4) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4
        StartBY(4) = StartBY16(4) + (IndexPal(4) / 2 * 4)
        StartBY16(5) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4
        StartBY(5) = StartBY16(5) + (IndexPal(5) / 2 * 4)
        StartBY16(6) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4
        StartBY(6) = StartBY16(6) + (IndexPal(6) / 2 * 4)
        StartBY16(7) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4
        StartBY(7) = StartBY16(7) + (IndexPal(7) / 2 * 4)
        StartBY16(8) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4
        StartBY(8) = StartBY16(8) + (IndexPal(8) / 2 * 4)
        StartBY16(9) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4
        StartBY(9) = StartBY16(9) + (IndexPal(9) / 2 * 4)
        StartBY16(10) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4
        StartBY(10) = StartBY16(10) + (IndexPal(10) / 2 * 4)
        StartBY16(11) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4 + IndexPal(10) * 4
        StartBY(11) = StartBY16(11) + (IndexPal(11) / 2 * 4)
        StartBY16(12) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4 + IndexPal(10) * 4 + IndexPal(11) * 4
        StartBY(12) = StartBY16(12) + (IndexPal(12) / 2 * 4)
        StartBY16(13) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4 + IndexPal(10) * 4 + IndexPal(11) * 4 + IndexPal(12) * 4
        StartBY(13) = StartBY16(13) + (IndexPal(13) / 2 * 4)
        StartBY16(14) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4 + IndexPal(10) * 4 + IndexPal(11) * 4 + IndexPal(12) * 4 + IndexPal(13) * 4
        StartBY(14) = StartBY16(14) + (IndexPal(14) / 2 * 4)
        StartBY16(15) = 25 + IndexPal(0) * 4 + IndexPal(1) * 4 + IndexPal(2) * 4 + IndexPal(3) * 4 + IndexPal(4) * 4 + IndexPal(5) * 4 + IndexPal(6) * 4 + IndexPal(7) * 4 + IndexPal(8) * 4 + IndexPal(9) * 4 + IndexPal(10) * 4 + IndexPal(11) * 4 + IndexPal(12) * 4 + IndexPal(13) * 4 + IndexPal(14) * 4
        ' For TrN 0 this gives 985 + 112 = 1097, past entry 255. The callers store it only after
        ' the last ramp, so nothing is written from it.
        StartBY(15) = StartBY16(15) + (IndexPal(15) / 2 * 4)
    End Sub

    Public Sub ChangPalName_Bscan()
        ' The label changes only when the selected form is a MainForm; otherwise the call does
        ' nothing.
        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
            Dim frm As MainForm = CType(PublicSettings.SelectedFormTag, MainForm)
            frm.lblPalette.Text = TrFileName
        End If
    End Sub
    Public Sub CrateTrans()
    End Sub

    Public Sub StartEnd()
        Dim ColorP As Byte
        Dim J As Short
        ' Fills every entry with colour 0; the ramps start at StartBY(0), so the first half band
        ' keeps this colour. Writes to file FileNum_PT.
        For J = 25 To 1045 Step 4
            ColorP = R_Array(0)
            FilePut(FileNum_PT, ColorP, J)
        Next
        For J = 26 To 1046 Step 4
            ColorP = G_Array(0)
            FilePut(FileNum_PT, ColorP, J)
        Next
        For J = 27 To 1047 Step 4
            ColorP = B_Array(0)
            FilePut(FileNum_PT, ColorP, J)
        Next
    End Sub
    Public Sub GetColors()
        Dim Coloraddress(15) As Short
        Dim addrr As Short
        Dim Color As Byte
        Dim indx As Short
        ' ReDim discards any earlier flags, and the loop below then marks all 16 colours as
        ' selected.
        ReDim SelColors(15)
        ' The file is built from the palette directory and the transform file name held in
        ' PublicSettings.
        OpenPalName = PublicSettings.PalDirAdd & "\" & PublicSettings.PalNameFileTran
        Dim openfile As Integer
        openfile = FreeFile()
        FileOpen(openfile, OpenPalName, OpenMode.Binary)

        ' The 16 source colours sit 64 bytes (16 entries) apart; here the last one is read from
        ' byte 985, the first entry of its band. IndexPal takes the band widths of FillArray_PT's
        ' curve, as StartBY does, so the stepN sums below match the start bytes.
        For indx = 0 To 15 Step 1
            ColorSelected(indx) = 1
            IndexPal(indx) = PosIndPal(indx + 1) - PosIndPal(indx)
            addrr = 25 + (64 * indx)
            FileGet(openfile, Color, addrr)
            R_Array(indx) = Color
            addrr = addrr + 1
            FileGet(openfile, Color, addrr)
            G_Array(indx) = Color
            addrr = addrr + 1
            FileGet(openfile, Color, addrr)
            B_Array(indx) = Color
            SelColors(indx) = 1
        Next
        FileClose(openfile)

        ' With PCA 16 the colours are only read; nothing is written back.
        If PublicSettings.PCA = 16 Then
        End If
        If PublicSettings.PCA = 256 Then
            'aprire palette selezionata coleusato e fare la media
            Dim help As Short
            ' Reopens the file under the same openfile number, which the ramps write to.
            ' StartBY must already hold FillArray_PT's values.
            FileOpen(openfile, OpenPalName, OpenMode.Binary)
            ' TwoColors_Fun and StartEnd write to FileNum_PT, so it must name this open file
            ' before they run.
            FileNum_PT = openfile
            LastColorR = R_Array(0)
            LastColorG = G_Array(0)
            LastColorB = B_Array(0)
            ' The first ramp starts at the middle of band 0, after the half band that StartEnd
            ' leaves in colour 0.
            StartByte = StartBY(0)
            LastStepIndex = 0
            ' StartEnd fills the whole palette first, so any entry no ramp reaches keeps colour 0.
            StartEnd()
            For indx = 1 To 15 Step 1
                ' Every flag was just set to 1, so indx always follows LastStepIndex by one and
                ' the sum loops below run zero times.
                If SelColors(indx) = 1 Then
                    NewColorR = R_Array(indx)
                    NewColorG = G_Array(indx)
                    NewColorB = B_Array(indx)
                    ' This case applies only when no colour between 1 and 14 was selected; the
                    ' single ramp then spans 256 entries.
                    If LastStepIndex = 0 And indx = 15 Then
                        stepN = 256
                    End If
                    If LastStepIndex = 0 And indx < 15 Then 'caso primo colore selezionato non uguale al primo
                        stepN = 0
                        For help = 1 To indx - 2 Step 1
                            stepN = stepN + IndexPal(help)
                        Next
                        ' Distance between band midpoints: half the start band, half band indx,
                        ' and the whole bands between. With 16-wide bands and indx 3: 16 + 8 + 8
                        ' = 32.
                        stepN = stepN + (IndexPal(0) / 2) + (IndexPal(indx) / 2)
                    End If
                    If LastStepIndex > 0 And indx < 15 Then 'altri casi
                        stepN = 0
                        For help = LastStepIndex + 1 To indx - 2 Step 1
                            stepN = stepN + IndexPal(help)
                        Next
                        ' For adjacent bands only the two half-widths remain: 16-wide bands give 8
                        ' + 8 = 16 entries from one middle to the next.
                        stepN = stepN + (IndexPal(LastStepIndex) / 2) + (IndexPal(indx) / 2)
                    End If
                    If LastStepIndex > 0 And indx = 15 Then
                        stepN = 0
                        For help = LastStepIndex + 1 To 15 - 2 Step 1
                            stepN = stepN + IndexPal(help)
                        Next
                        ' For the last colour the end half-width comes from band 14, not band 15.
                        stepN = stepN + (IndexPal(LastStepIndex) / 2) + (IndexPal(14) / 2)
                    End If
                    ' This ramp also runs past the target to the end of the file; the next ramp
                    ' overwrites that tail from its own StartByte.
                    TwoColors_Fun()
                    ' The next ramp starts at the middle of the band just reached.
                    StartByte = StartBY(indx)
                    LastColorR = R_Array(indx)
                    LastColorG = G_Array(indx)
                    LastColorB = B_Array(indx)
                    LastStepIndex = indx
                End If

            Next
            ' The file is closed only after all 15 ramps have been written.
            FileClose(openfile)
            '------------------------

        End If
    End Sub
    Public Sub CreateFilePalette_transform()
        Dim fileNum As Integer
        Dim Valore As String
        Valore = "52"
        ' Each byte is parsed from a hexadecimal string and then narrowed to a Byte; the values
        ' are fixed and do not depend on any input.
        HederArray(0) = CInt("&H" & Valore)
        Valore = "49"
        HederArray(1) = CInt("&H" & Valore)
        Valore = "46"
        HederArray(2) = CInt("&H" & Valore)
        HederArray(3) = CInt("&H" & Valore)
        Valore = "10"
        HederArray(4) = CInt("&H" & Valore)
        Valore = "04"
        HederArray(5) = CInt("&H" & Valore)
        Valore = "00"
        HederArray(6) = CInt("&H" & Valore)
        HederArray(7) = CInt("&H" & Valore)
        Valore = "50"
        HederArray(8) = CInt("&H" & Valore)
        Valore = "41"
        HederArray(9) = CInt("&H" & Valore)
        Valore = "4C"
        HederArray(10) = CInt("&H" & Valore)
        Valore = "20"
        HederArray(11) = CInt("&H" & Valore)
        Valore = "64"
        HederArray(12) = CInt("&H" & Valore)
        Valore = "61"
        HederArray(13) = CInt("&H" & Valore)
        Valore = "74"
        HederArray(14) = CInt("&H" & Valore)
        Valore = "61"
        HederArray(15) = CInt("&H" & Valore)
        Valore = "04"
        HederArray(16) = CInt("&H" & Valore)
        HederArray(17) = CInt("&H" & Valore)
        Valore = "00"
        HederArray(18) = CInt("&H" & Valore)
        HederArray(19) = CInt("&H" & Valore)
        HederArray(20) = CInt("&H" & Valore)
        Valore = "03"
        HederArray(21) = CInt("&H" & Valore)
        Valore = "00"
        HederArray(22) = CInt("&H" & Valore)
        Valore = "01"
        HederArray(23) = CInt("&H" & Valore)
        ' TransformPath is joined with the file name directly, so it must already end with a
        ' separator.
        workFile_Transform = PublicSettings.TransformPath & "t.pal"
        ' Opening an existing file in Binary mode keeps its old bytes, so the file is deleted
        ' first; the new file then holds only the header.
        If File.Exists(workFile_Transform) = True Then
            File.Delete(workFile_Transform)
        End If
        fileNum = FreeFile()
        FileOpen(fileNum, workFile_Transform, OpenMode.Binary)
        ' The array is written from byte 1; it has 25 elements, and index 24, which is not
        ' assigned here, lands on byte 25.
        FilePut(fileNum, HederArray, 1)
        ' FileClose with no arguments closes every file opened with FileOpen, not only fileNum.
        FileClose()
    End Sub

    Public Sub ReadPalette()
        Dim Color As Byte
        Dim Coloraddress() As Short
        Dim addrr As Short
        Dim indx As Short
        Dim END_FILE As Long
        Dim SizeFileCol As Long
        OpenPalName = PublicSettings.PalDirAdd & "\" & PublicSettings.SelectedFileName
        Dim openfile As Integer
        openfile = FreeFile()
        FileOpen(openfile, OpenPalName, OpenMode.Binary)
        ' LOF gives the file length in bytes, so the checks below use the real size.
        SizeFileCol = LOF(openfile)
        If SizeFileCol <= 25 Then
            MsgBox("Empty file.")
            FileClose(openfile)
            Exit Sub
        End If
        ' Files from 26 to 999 bytes are rejected as corrupted; the message box is the only
        ' report, and no field is changed.
        If SizeFileCol < 1000 Then
            MsgBox("File is corrupted.")
            FileClose(openfile)
            Exit Sub
        End If
        END_FILE = SizeFileCol - 1
        ReDim EditFileContenc(0 To END_FILE)
        ' The whole file is read into EditFileContenc before the 16 colours are read one by one.
        FileGet(openfile, EditFileContenc, 1)
        ReDim Coloraddress(15)
        ReDim SelColors(15)
        'RIPRISTINA VALORI
        For indx = 0 To 15 Step 1
            ColorSelected(indx) = 1
            ' Every band is reset to 16 entries, so the widths from FillArray_PT are overwritten
            ' here.
            IndexPal(indx) = 16
            If indx = 15 Then
                ' Colour 15 comes from byte 1045, entry 255, the last entry of the palette; the
                ' other colours come from the first entry of their band.
                addrr = 25 + (64 * (indx + 1)) - 4
            Else
                addrr = 25 + (64 * indx)
            End If
            FileGet(openfile, Color, addrr)
            R_Array(indx) = Color
            addrr = addrr + 1
            FileGet(openfile, Color, addrr)
            G_Array(indx) = Color
            addrr = addrr + 1
            FileGet(openfile, Color, addrr)
            B_Array(indx) = Color
            SelColors(indx) = 1
        Next
        ' From here on, DoGradient rebuilds this same file.
        workFile_PT = OpenPalName 'CHIAMA SULLA SINISTRA'

        FileClose(openfile)

    End Sub

    ''' <summary>
    ''' Rebuilds the whole palette in workFile_PT: colour 0 fills everything, then each selected
    ''' colour ramps from the previous one. Index 0 is always the start colour, whatever
    ''' SelColors(0) holds. Any error jumps to END_ROUTINE, which closes the file and reports
    ''' that the palette was not rebuilt.
    ''' </summary>
    Public Sub DoGradient()
        On Error GoTo END_ROUTINE
        Dim i, u As Short
        Dim LastSelectedIndex As Short
        Dim openfile As Long
        ' The number must come from FreeFile so it does not clash with a file that is already
        ' open.
        openfile = FreeFile()
        ' The colour writes go to FileNum_PT, the file opened here.
        FileOpen(openfile, workFile_PT, OpenMode.Binary)
        FileNum_PT = openfile
        LastColorR = R_Array(0)
        LastColorG = G_Array(0)
        LastColorB = B_Array(0)
        StartByte = StartBY(0)
        LastStepIndex = 0
        ' T2 is the divisor for the band widths: 2 uses half-widths, and 1 uses whole widths.
        Dim T2 As Short = 1
        StartEnd()

        For i = 1 To 15 Step 1
            ' Keeps the window responsive between the 15 ramps.
            System.Windows.Forms.Application.DoEvents()
            ' Half-widths are used only when the colour just before i is selected; otherwise whole
            ' band widths are added.
            If SelColors(i - 1) = 1 Then
                T2 = 2
            Else
                T2 = 1
            End If
            If SelColors(i) = 1 Then
                NewColorR = R_Array(i)
                NewColorG = G_Array(i)
                NewColorB = B_Array(i)
                ' Colour 15 with nothing selected in between gives one ramp across all 256
                ' entries.
                If LastStepIndex = 0 And i = 15 Then
                    stepN = 256
                End If
                If LastStepIndex = 0 And i < 15 Then 'caso primo colore selezionato non uguale al primo
                    stepN = 0
                    For u = 1 To i - 2 Step 1
                        stepN = stepN + IndexPal(u)
                    Next
                    ' Example: with 16-wide bands, i = 3 and colour 2 unselected, T2 is 1, so
                    ' stepN = 16 + 16 + 16 = 48.
                    stepN = stepN + (IndexPal(0) / T2) + (IndexPal(i) / T2)
                End If
                If LastStepIndex > 0 And i < 15 Then 'altri casi
                    stepN = 0
                    For u = LastStepIndex + 1 To i - 2 Step 1
                        stepN = stepN + IndexPal(u)
                    Next
                    stepN = stepN + (IndexPal(LastStepIndex) / T2) + (IndexPal(i) / T2)
                End If
                If LastStepIndex > 0 And i = 15 Then 'altro caso
                    stepN = 0
                    ' For the last colour the sum stops at band 13, and the end width below comes
                    ' from band 14.
                    For u = LastStepIndex + 1 To 13 Step 1
                        stepN = stepN + IndexPal(u)
                    Next
                    stepN = stepN + (IndexPal(LastStepIndex) / T2) + (IndexPal(14) / T2)
                End If
                ' SelColors, IndexPal and StartBY must already be filled; an unallocated SelColors
                ' makes this loop fail and sends control to END_ROUTINE.
                TwoColors_Fun()
                StartByte = StartBY(i)
                LastColorR = R_Array(i)
                LastColorG = G_Array(i)
                LastColorB = B_Array(i)
                LastStepIndex = i
            End If
        Next
        ' Exit Sub keeps the success path from reaching the error message.
        FileClose(openfile)
        Exit Sub
END_ROUTINE:
        ' The file opened above is closed on any failure, and the message is the only report of
        ' it.
        FileClose(openfile)
        MsgBox("The palette could not be rebuilt.", MsgBoxStyle.Critical, "PelmeLin®")
    End Sub

    Public Sub LoadToEdit_PT()
        Dim Coloraddress() As Short
        Dim addrr As Short
        Dim Color As Byte
        Dim FileContenc() As Byte
        Dim filetemp As String
        ' LoadToEdit_PT reads the same file that ReadPalette reads: the palette directory plus
        ' SelectedFileName.
        filetemp = PublicSettings.PalDirAdd & "\" & PublicSettings.SelectedFileName
        Dim spaz As Long
        Dim Sizeofile As Long
        Dim fileLoad As Integer
        Dim u As Short
        fileLoad = FreeFile()
        FileOpen(fileLoad, filetemp, OpenMode.Binary)
        Sizeofile = LOF(fileLoad)
        spaz = Sizeofile - 1
        ReDim FileContenc(0 To spaz)
        ' The contents read here go into a local array and are dropped when the method returns.
        FileGet(fileLoad, FileContenc, 1)
        ReDim Coloraddress(15)
        ReDim SelColors(15)
        'AZZERA
        For u = 0 To 15 Step 1
            SelColors(u) = 0
        Next
        'RIPRISTINA VALORI
        For u = 0 To 15 Step 1
            SelColors(u) = 1
            IndexPal(u) = 16
            If u = 15 Then
                ' The 16 colours are read from the same bytes as in ReadPalette, with colour 15 at
                ' entry 255.
                addrr = 25 + (64 * (u + 1)) - 4
            Else
                addrr = 25 + (64 * u)
            End If
            FileGet(fileLoad, Color, addrr)
            R_Array(u) = Color
            addrr = addrr + 1
            FileGet(fileLoad, Color, addrr)
            G_Array(u) = Color
            addrr = addrr + 1
            FileGet(fileLoad, Color, addrr)
            B_Array(u) = Color
            SelColors(u) = 1
        Next
        ' Unlike ReadPalette, LoadToEdit_PT neither checks the file size nor sets workFile_PT.
        FileClose(fileLoad)
    End Sub

    Public Sub SelectedPalette_Palette()
        ' Values 1 to 8 pick the matching Pal1N to Pal8N name; any other value leaves
        ' SelectedFileName unchanged.
        If PublicSettings.Pal_to_Remove = 1 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal1N
        End If
        If PublicSettings.Pal_to_Remove = 2 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal2N
        End If
        If PublicSettings.Pal_to_Remove = 3 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal3N
        End If
        If PublicSettings.Pal_to_Remove = 4 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal4N
        End If
        If PublicSettings.Pal_to_Remove = 5 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal5N
        End If
        If PublicSettings.Pal_to_Remove = 6 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal6N
        End If
        If PublicSettings.Pal_to_Remove = 7 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal7N
        End If
        If PublicSettings.Pal_to_Remove = 8 Then
            PublicSettings.SelectedFileName = PublicSettings.Pal8N
        End If
    End Sub


End Module
