''' <summary>
''' Builds palette files from fixed data and from a source palette. CreateFilePalette writes a fixed
''' 24-byte header into PaletteTransform.workFile_PT and records that path as a temp file.
''' CreateTransforms turns the palette at PublicSettings.PalName into nineteen derived palettes
''' under PublicSettings.PalDirAdd. GetPalette samples sixteen key colours from the source into
''' RArray, GArray and BArray and keeps the source's 24-byte header in Header. Each FFast, Fast and
''' Slow routine then fills StArray, sets TrName and calls BildPal, which writes the header plus 256
''' entries blending linearly between consecutive key colours. These module fields are the only link
''' between the steps, so GetPalette must run before any BildPal call, and StArray and TrName must
''' be set together just before each call.
''' </summary>
Module TransformsPalette
    ''' <summary>
    ''' Path of the palette that GetPalette reads. CreateTransforms copies PublicSettings.PalName
    ''' into it immediately before the read.
    ''' </summary>
    Private GetPalette_name As String
    ''' <summary>
    ''' Segment lengths for BildPal: StArray(k) is the number of entries leading from key colour k
    ''' to key colour k+1, for k from 1 to 15, and every routine here fills exactly those fifteen
    ''' indexes. In each of the nineteen routines the fifteen values add up to 239. With the two
    ''' leading entries and the fifteen repeated key entries, that gives 256 entries per file.
    ''' </summary>
    Private StArray(16) As Integer
    ''' <summary>
    ''' Output path for the next BildPal call. Each transform routine sets it, deletes any file
    ''' already there and then calls BildPal.
    ''' </summary>
    Dim TrName As String
    ''' <summary>
    ''' Red channel of the sixteen key colours at indexes 1 to 16, filled by GetPalette. Index 0 and
    ''' indexes above 16 are never written here.
    ''' </summary>
    Dim RArray(256) As Byte
    ''' <summary>
    ''' Green channel of the key colours, filled by GetPalette in the same pass and at the same
    ''' indexes as RArray.
    ''' </summary>
    Dim GArray(256) As Byte
    ''' <summary>
    ''' Blue channel of the key colours, filled by GetPalette in the same pass and at the same
    ''' indexes as RArray.
    ''' </summary>
    Dim BArray(256) As Byte
    ''' <summary>The 24 header bytes of PalName, which GetPalette reads and BildPal writes.</summary>
    Dim Header(23) As Byte

    ''' <summary>
    ''' Fills PaletteTransform.HederArray(0) to (23) with a fixed byte sequence, writes the array at
    ''' the start of PaletteTransform.workFile_PT and adds that path to the temp-file list. It uses
    ''' none of this module's own fields, so it does not depend on CreateTransforms having run, in
    ''' either order.
    ''' </summary>
    Public Sub CreateFilePalette()

        Dim temp As String
        Dim Fn As Integer

        ' CByte parses each two-digit string as hexadecimal because of the &H prefix, so every
        ' value fits in a byte. Where one assignment to temp is followed by two stores, both
        ' indexes receive the same byte.
        temp = "52"
        PaletteTransform.HederArray(0) = CByte("&H" & temp)
        temp = "49"
        PaletteTransform.HederArray(1) = CByte("&H" & temp)
        temp = "46"
        PaletteTransform.HederArray(2) = CByte("&H" & temp)
        PaletteTransform.HederArray(3) = CByte("&H" & temp)
        temp = "10"
        PaletteTransform.HederArray(4) = CByte("&H" & temp)
        temp = "04"
        PaletteTransform.HederArray(5) = CByte("&H" & temp)
        temp = "00"
        PaletteTransform.HederArray(6) = CByte("&H" & temp)
        PaletteTransform.HederArray(7) = CByte("&H" & temp)
        temp = "50"
        PaletteTransform.HederArray(8) = CByte("&H" & temp)
        temp = "41"
        PaletteTransform.HederArray(9) = CByte("&H" & temp)
        temp = "4C"
        PaletteTransform.HederArray(10) = CByte("&H" & temp)
        temp = "20"
        PaletteTransform.HederArray(11) = CByte("&H" & temp)
        temp = "64"
        PaletteTransform.HederArray(12) = CByte("&H" & temp)
        temp = "61"
        PaletteTransform.HederArray(13) = CByte("&H" & temp)
        temp = "74"
        PaletteTransform.HederArray(14) = CByte("&H" & temp)
        temp = "61"
        PaletteTransform.HederArray(15) = CByte("&H" & temp)
        temp = "04"
        PaletteTransform.HederArray(16) = CByte("&H" & temp)
        PaletteTransform.HederArray(17) = CByte("&H" & temp)
        temp = "00"
        PaletteTransform.HederArray(18) = CByte("&H" & temp)
        PaletteTransform.HederArray(19) = CByte("&H" & temp)
        PaletteTransform.HederArray(20) = CByte("&H" & temp)
        temp = "03"
        PaletteTransform.HederArray(21) = CByte("&H" & temp)
        temp = "00"
        PaletteTransform.HederArray(22) = CByte("&H" & temp)
        temp = "01"
        PaletteTransform.HederArray(23) = CByte("&H" & temp)

        ' FreeFile returns an unused file number. In binary mode, position 1 is the first byte of
        ' the file, so the array's bytes go in from the very start.
        Fn = FreeFile()
        FileOpen(Fn, PaletteTransform.workFile_PT, OpenMode.Binary)
        FilePut(Fn, PaletteTransform.HederArray, 1)
        FileClose(Fn)
        ' TempFileIndex is the next free slot. ReDim Preserve grows the array until that index
        ' exists and keeps the earlier paths, and the increment afterwards keeps index and array
        ' in step. Example: with TempFileIndex = 3, the bounds become 0 to 3, the path lands in
        ' slot 3 and the index becomes 4.
        ReDim Preserve PublicSettings.TempFilesArray(PublicSettings.TempFileIndex)
        PublicSettings.TempFilesArray(PublicSettings.TempFileIndex) = PaletteTransform.workFile_PT
        PublicSettings.TempFileIndex += 1

    End Sub

    ''' <summary>
    ''' Reads the source palette once, then writes the nineteen derived files one after another.
    ''' Every routine after GetPalette reuses the same Header and key colours and changes only
    ''' StArray and TrName.
    ''' </summary>
    Public Sub CreateTransforms()

        GetPalette_name = PublicSettings.PalName
        ' This call must come first because BildPal reads Header and the colour arrays that
        ' GetPalette fills. Without it, BildPal writes the arrays' zero defaults or leftovers from
        ' an earlier run.
        GetPalette()
        FFast()
        Fast1()
        Fast2()
        Fast3()
        Fast4()
        Fast5()
        Fast6()
        Fast7()
        Fast8()
        Fast9()
        Slow1()
        Slow2()
        Slow3()
        Slow4()
        Slow5()
        Slow6()
        Slow7()
        Slow8()
        Slow9()

    End Sub
    ''' <summary>
    ''' Gives 70 entries to the segment from key 1 to key 2 and 71 to the segment from key 15 to key
    ''' 16, down to 2 at the centre, and writes FF.pal. Its lengths total 239: 2 + 239 + 15 = 256
    ''' entries.
    ''' </summary>
    Private Sub FFast()

        StArray(1) = 70
        StArray(2) = 13
        StArray(3) = 11
        StArray(4) = 9
        StArray(5) = 7
        StArray(6) = 5
        StArray(7) = 3
        StArray(8) = 2
        StArray(9) = 3
        StArray(10) = 5
        StArray(11) = 7
        StArray(12) = 9
        StArray(13) = 11
        StArray(14) = 13
        StArray(15) = 71
        TrName = PublicSettings.PalDirAdd & "FF.pal"
        ' Binary mode does not shorten an existing file. Deleting it first means no bytes from an
        ' older, longer file survive; BildPal writes the 24 header bytes and the entries.
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If

        BildPal()
    End Sub

    ''' <summary>
    ''' Same symmetric shape as FFast with the outer segments shortened to 56 and 57. The inner ones
    ''' each grow by 2 and the centre by 4, so the total stays 239. Writes F1.pal.
    ''' </summary>
    Private Sub Fast1()

        StArray(1) = 56
        StArray(2) = 15
        StArray(3) = 13
        StArray(4) = 11
        StArray(5) = 9
        StArray(6) = 7
        StArray(7) = 5
        StArray(8) = 6
        StArray(9) = 5
        StArray(10) = 7
        StArray(11) = 9
        StArray(12) = 11
        StArray(13) = 13
        StArray(14) = 15
        StArray(15) = 57
        TrName = PublicSettings.PalDirAdd & "F1.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()

    End Sub

    ''' <summary>
    ''' Outer segments of 42 and 43, and each inner one two longer than in Fast1. The fifteen values
    ''' still sum to 239. Writes F2.pal.
    ''' </summary>
    Private Sub Fast2()

        StArray(1) = 42
        StArray(2) = 17
        StArray(3) = 15
        StArray(4) = 13
        StArray(5) = 11
        StArray(6) = 9
        StArray(7) = 7
        StArray(8) = 10
        StArray(9) = 7
        StArray(10) = 9
        StArray(11) = 11
        StArray(12) = 13
        StArray(13) = 15
        StArray(14) = 17
        StArray(15) = 43
        TrName = PublicSettings.PalDirAdd & "F2.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Outer segments of 28 and 29, with the centre segment from key 8 to key 9 at 14. The total is
    ''' 239. Writes F3.pal.
    ''' </summary>
    Private Sub Fast3()

        StArray(1) = 28
        StArray(2) = 19
        StArray(3) = 17
        StArray(4) = 15
        StArray(5) = 13
        StArray(6) = 11
        StArray(7) = 9
        StArray(8) = 14
        StArray(9) = 9
        StArray(10) = 11
        StArray(11) = 13
        StArray(12) = 15
        StArray(13) = 17
        StArray(14) = 19
        StArray(15) = 29
        TrName = PublicSettings.PalDirAdd & "F3.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Outer segments of 14 and 15, with the centre at 18, so the segments are now of similar size.
    ''' The total is 239. Writes F4.pal.
    ''' </summary>
    Private Sub Fast4()

        StArray(1) = 14
        StArray(2) = 21
        StArray(3) = 19
        StArray(4) = 17
        StArray(5) = 15
        StArray(6) = 13
        StArray(7) = 11
        StArray(8) = 18
        StArray(9) = 11
        StArray(10) = 13
        StArray(11) = 15
        StArray(12) = 17
        StArray(13) = 19
        StArray(14) = 21
        StArray(15) = 15
        TrName = PublicSettings.PalDirAdd & "F4.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' The first and last segments drop to 2 and 3 and the next ones to 11, while 23 entries lie
    ''' between keys 3 and 4 and between keys 13 and 14. The total is 239. Writes F5.pal.
    ''' </summary>
    Private Sub Fast5()

        StArray(1) = 2
        StArray(2) = 11
        StArray(3) = 23
        StArray(4) = 21
        StArray(5) = 19
        StArray(6) = 17
        StArray(7) = 15
        StArray(8) = 22
        StArray(9) = 15
        StArray(10) = 17
        StArray(11) = 19
        StArray(12) = 21
        StArray(13) = 23
        StArray(14) = 11
        StArray(15) = 3
        TrName = PublicSettings.PalDirAdd & "F5.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Lengths rise from 6 at the ends to 58 for the segment from key 8 to key 9, then fall back to
    ''' 7. The total is 239. Writes F6.pal.
    ''' </summary>
    Private Sub Fast6()

        StArray(1) = 6
        StArray(2) = 9
        StArray(3) = 11
        StArray(4) = 13
        StArray(5) = 15
        StArray(6) = 17
        StArray(7) = 19
        StArray(8) = 58
        StArray(9) = 19
        StArray(10) = 17
        StArray(11) = 15
        StArray(12) = 13
        StArray(13) = 11
        StArray(14) = 9
        StArray(15) = 7
        TrName = PublicSettings.PalDirAdd & "F6.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()

    End Sub

    ''' <summary>
    ''' Same rising pattern with every outer segment two shorter and the centre segment at 86. The
    ''' total is 239. Writes F7.pal.
    ''' </summary>
    Private Sub Fast7()

        StArray(1) = 4
        StArray(2) = 7
        StArray(3) = 9
        StArray(4) = 11
        StArray(5) = 13
        StArray(6) = 15
        StArray(7) = 17
        StArray(8) = 86
        StArray(9) = 17
        StArray(10) = 15
        StArray(11) = 13
        StArray(12) = 11
        StArray(13) = 9
        StArray(14) = 7
        StArray(15) = 5
        TrName = PublicSettings.PalDirAdd & "F7.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' The centre segment grows to 114 and the outer ones shrink to 2 and 3. The total is 239.
    ''' Writes F8.pal.
    ''' </summary>
    Private Sub Fast8()

        StArray(1) = 2
        StArray(2) = 5
        StArray(3) = 7
        StArray(4) = 9
        StArray(5) = 11
        StArray(6) = 13
        StArray(7) = 15
        StArray(8) = 114
        StArray(9) = 15
        StArray(10) = 13
        StArray(11) = 11
        StArray(12) = 9
        StArray(13) = 7
        StArray(14) = 5
        StArray(15) = 3
        TrName = PublicSettings.PalDirAdd & "F8.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()


    End Sub

    ''' <summary>
    ''' The centre segment takes 138 of the 239 entries and both end segments have 1 entry. Writes
    ''' S-free F9.pal to the F9 name.
    ''' </summary>
    Private Sub Fast9()

        StArray(1) = 1
        StArray(2) = 2
        StArray(3) = 5
        StArray(4) = 7
        StArray(5) = 9
        StArray(6) = 11
        StArray(7) = 15
        StArray(8) = 138
        StArray(9) = 15
        StArray(10) = 11
        StArray(11) = 9
        StArray(12) = 7
        StArray(13) = 5
        StArray(14) = 3
        StArray(15) = 1
        TrName = PublicSettings.PalDirAdd & "F9.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()


    End Sub

    ''' <summary>
    ''' Four segments at each end have 26 or 27 entries, the six next to the centre have 3 and the
    ''' centre has 6, for a total of 239. Each later Slow routine moves 2 entries out of every outer
    ''' segment into every inner one, adding 4 at the centre. Writes S1.pal.
    ''' </summary>
    Private Sub Slow1()

        StArray(1) = 26
        StArray(2) = 27
        StArray(3) = 27
        StArray(4) = 27
        StArray(5) = 3
        StArray(6) = 3
        StArray(7) = 3
        StArray(8) = 6
        StArray(9) = 3
        StArray(10) = 3
        StArray(11) = 3
        StArray(12) = 27
        StArray(13) = 27
        StArray(14) = 27
        StArray(15) = 27
        TrName = PublicSettings.PalDirAdd & "S1.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Outer segments 24 and 25, inner 5, centre 10, for a total of 239. Writes S2.pal.
    ''' </summary>
    Private Sub Slow2()

        StArray(1) = 24
        StArray(2) = 25
        StArray(3) = 25
        StArray(4) = 25
        StArray(5) = 5
        StArray(6) = 5
        StArray(7) = 5
        StArray(8) = 10
        StArray(9) = 5
        StArray(10) = 5
        StArray(11) = 5
        StArray(12) = 25
        StArray(13) = 25
        StArray(14) = 25
        StArray(15) = 25
        TrName = PublicSettings.PalDirAdd & "S2.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Outer segments 22 and 23, inner 7, centre 14, for a total of 239. Writes S3.pal.
    ''' </summary>
    Private Sub Slow3()

        StArray(1) = 22
        StArray(2) = 23
        StArray(3) = 23
        StArray(4) = 23
        StArray(5) = 7
        StArray(6) = 7
        StArray(7) = 7
        StArray(8) = 14
        StArray(9) = 7
        StArray(10) = 7
        StArray(11) = 7
        StArray(12) = 23
        StArray(13) = 23
        StArray(14) = 23
        StArray(15) = 23
        TrName = PublicSettings.PalDirAdd & "S3.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' Outer segments 20 and 21, inner 9, centre 18, for a total of 239. Writes S4.pal.
    ''' </summary>
    Private Sub Slow4()

        StArray(1) = 20
        StArray(2) = 21
        StArray(3) = 21
        StArray(4) = 21
        StArray(5) = 9
        StArray(6) = 9
        StArray(7) = 9
        StArray(8) = 18
        StArray(9) = 9
        StArray(10) = 9
        StArray(11) = 9
        StArray(12) = 21
        StArray(13) = 21
        StArray(14) = 21
        StArray(15) = 21
        TrName = PublicSettings.PalDirAdd & "S4.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' Outer segments 18 and 19, inner 11, centre 22, for a total of 239. Writes S5.pal.
    ''' </summary>
    Private Sub Slow5()

        StArray(1) = 18
        StArray(2) = 19
        StArray(3) = 19
        StArray(4) = 19
        StArray(5) = 11
        StArray(6) = 11
        StArray(7) = 11
        StArray(8) = 22
        StArray(9) = 11
        StArray(10) = 11
        StArray(11) = 11
        StArray(12) = 19
        StArray(13) = 19
        StArray(14) = 19
        StArray(15) = 19
        TrName = PublicSettings.PalDirAdd & "S5.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' Outer segments 16 and 17, inner 13, centre 26, for a total of 239. Writes S6.pal.
    ''' </summary>
    Private Sub Slow6()

        StArray(1) = 16
        StArray(2) = 17
        StArray(3) = 17
        StArray(4) = 17
        StArray(5) = 13
        StArray(6) = 13
        StArray(7) = 13
        StArray(8) = 26
        StArray(9) = 13
        StArray(10) = 13
        StArray(11) = 13
        StArray(12) = 17
        StArray(13) = 17
        StArray(14) = 17
        StArray(15) = 17
        TrName = PublicSettings.PalDirAdd & "S6.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' The inner segments, now 17 each with 34 at the centre, are longer than the outer ones at 12
    ''' and 13. The total is 239. Writes S7.pal.
    ''' </summary>
    Private Sub Slow7()

        StArray(1) = 12
        StArray(2) = 13
        StArray(3) = 13
        StArray(4) = 13
        StArray(5) = 17
        StArray(6) = 17
        StArray(7) = 17
        StArray(8) = 34
        StArray(9) = 17
        StArray(10) = 17
        StArray(11) = 17
        StArray(12) = 13
        StArray(13) = 13
        StArray(14) = 13
        StArray(15) = 13
        TrName = PublicSettings.PalDirAdd & "S7.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' Outer segments 10 and 11, inner 19, centre 38, for a total of 239. Writes S8.pal.
    ''' </summary>
    Private Sub Slow8()

        StArray(1) = 10
        StArray(2) = 11
        StArray(3) = 11
        StArray(4) = 11
        StArray(5) = 19
        StArray(6) = 19
        StArray(7) = 19
        StArray(8) = 38
        StArray(9) = 19
        StArray(10) = 19
        StArray(11) = 19
        StArray(12) = 11
        StArray(13) = 11
        StArray(14) = 11
        StArray(15) = 11
        TrName = PublicSettings.PalDirAdd & "S8.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub
    ''' <summary>
    ''' Outer segments 8 and 9, inner 21, centre 42, for a total of 239. Writes S9.pal.
    ''' </summary>
    Private Sub Slow9()

        StArray(1) = 8
        StArray(2) = 9
        StArray(3) = 9
        StArray(4) = 9
        StArray(5) = 21
        StArray(6) = 21
        StArray(7) = 21
        StArray(8) = 42
        StArray(9) = 21
        StArray(10) = 21
        StArray(11) = 21
        StArray(12) = 9
        StArray(13) = 9
        StArray(14) = 9
        StArray(15) = 9
        TrName = PublicSettings.PalDirAdd & "S9.pal"
        If System.IO.File.Exists(TrName) = True Then
            System.IO.File.Delete(TrName)
        End If
        BildPal()
    End Sub

    ''' <summary>
    ''' Reads the 24-byte header into Header, then, from byte 25 on, takes the first three bytes of
    ''' every 17th four-byte entry as one key colour. Zero steps by 68 (17 entries of 4 bytes)
    ''' through 25, 93, 161 and so on up to 1045. That is 16 passes before it would exceed 1049, so
    ''' keys 1 to 16 come from entries 0, 17, 34 and onward up to 255. The fourth byte of each entry
    ''' is skipped.
    ''' </summary>
    Private Sub GetPalette()


        Dim Zero, Pos As Long
        Dim c1 As Byte
        Dim Rv, Gv, Bv As Integer
        Dim FF As Integer
        Dim ik As Integer


        FF = FreeFile()
        ' FileGet positions are 1-based in binary mode, which is why the header is read at 1 and
        ' the first entry starts right after it at 25.
        FileOpen(FF, GetPalette_name, OpenMode.Binary)
        FileGet(FF, Header, 1)
        ik = 1


        Zero = 25
        Do
            ' Red is at Zero, green at Zero + 1 and blue at Zero + 2. Each is read into the single
            ' byte c1 before being kept.
            FileGet(FF, c1, Zero)
            Rv = c1
            Pos = Zero + 1
            FileGet(FF, c1, Pos)
            Gv = c1
            Pos = Zero + 2
            FileGet(FF, c1, Pos)
            Bv = c1

            ' ik runs from 1 to 16 in step with Zero, so key n is stored at index n, where BildPal
            ' expects it.
            RArray(ik) = CByte(Rv)
            GArray(ik) = CByte(Gv)
            BArray(ik) = CByte(Bv)

            ik = ik + 1
            ' Example: the last pass has Zero = 25 + 15 × 68 = 1045 and reads bytes 1045 to 1047.
            ' The next value, 1113, fails the test and ends the loop.
            Zero = Zero + 68
        Loop While Zero <= 1049
        FileClose(FF)

    End Sub

    ''' <summary>
    ''' Writes TrName as Header followed by four-byte entries of R, G, B, 0. For each k, it writes
    ''' StArray(k) entries whose channels are key k plus (key k+1 − key k) / StArray(k) × step, for
    ''' step 1 to StArray(k), so the last of them rounds to key k+1. It then writes key k+1 once
    ''' more as its own entry. Zero holds the position of the last byte written, and each loop
    ''' starts at Zero + 1.
    ''' </summary>
    Private Sub BildPal()

        ' Rr is the one-byte buffer, so each FilePut writes a single channel. Key colours are kept
        ' as R, G, B in the Rt variables. Key 1 is Rt1 to Rt3. Keys 2 to 5 are Rt4/Rt8/Rt12,
        ' Rt5/Rt9/Rt13, Rt6/Rt10/Rt14 and Rt7/Rt11/Rt15. Keys 6 to 16 take three consecutive names
        ' each, from Rt16 up to Rt48.
        Dim Rr As Byte
        Dim Rt1, Rt2, Rt3, Rt4 As Short
        Dim Rt5, Rt6, Rt7, Rt8 As Short
        Dim Rt9, Rt10, Rt11, Rt12 As Short
        Dim Rt13, Rt14, Rt15, Rt16 As Short
        Dim Rt17, Rt18, Rt19, Rt20 As Short
        Dim Rt21, Rt22, Rt23, Rt24 As Short
        Dim Rt25, Rt26, Rt27, Rt28 As Short
        Dim Rt29, Rt30, Rt31, Rt32 As Short
        Dim Rt33, Rt34, Rt35, Rt36 As Short
        Dim Rt37, Rt38, Rt39, Rt40 As Short
        Dim Rt41, Rt42, Rt43, Rt44 As Short
        Dim Rt45, Rt46, Rt47, Rt48 As Short
        Dim z As Integer
        Dim ik As Short
        Dim Zn As Long
        Dim Zero As Short
        Dim Ra As Short
        Dim Span As Short
        Dim F1Array, F2Array, F3Array, F4Array, F5Array, F6Array, F7Array, F8Array, F9Array As Short
        Dim F10Array, F11Array, F12Array, F13Array, F14Array, F15Array, F16Array As Short

        ' The blending below uses /, which yields a Double, so the fractional step is kept until
        ' CByte rounds the result to the nearest whole number, with exact halves going to the even
        ' value. Since every result lies between two byte values, it always fits in a byte.
        F1Array = StArray(1)
        F2Array = StArray(2)
        F3Array = StArray(3)
        F4Array = StArray(4)
        F5Array = StArray(5)
        F6Array = StArray(6)
        F7Array = StArray(7)
        F8Array = StArray(8)
        F9Array = StArray(9)
        F10Array = StArray(10)
        F11Array = StArray(11)
        F12Array = StArray(12)
        F13Array = StArray(13)
        F14Array = StArray(14)
        F15Array = StArray(15)
        F16Array = StArray(16)


        ik = 1

        z = FreeFile()
        FileOpen(z, TrName, OpenMode.Binary)
        ' The source palette's header comes first. Entries start after its 24 bytes. These two
        ' writes are entries 0 and 1, both set to key 1.
        FilePut(z, Header, 1)
        ' Zn is the 1-based position of the next byte to write, and 25 is the first byte after the
        ' 24 header bytes.
        Zn = 25

        Rt1 = RArray(1)
        Rt2 = GArray(1)
        Rt3 = BArray(1)
        Rr = Rt1
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt2
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt3
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        ' Each entry's fourth byte is written as 0, whatever the source entry held there.
        FilePut(z, 0, Zn)
        Zn = Zn + 1
        Rr = Rt1
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt2
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt3
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        ' Zero now marks byte 32, the last byte of entry 1. Each section ends by saving the
        ' position of its last byte here.
        Zero = CShort(Zn)
        ik = 1

        ' Span is the byte length of the segment, 4 per entry. Each pass moves Zn by 4: three
        ' increments in the body plus one from Next. The loop therefore runs exactly F1Array
        ' times, and with F1Array = 70 it covers bytes 33 to 312. A length of 0 would make Ra
        ' equal Zero, so the loop would not run and the division would never be reached.
        Span = F1Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            ' The next key colour is reloaded on every pass but never changes. These values stay
            ' set after the loop for the repeated key entry and for the next segment.
            Rt4 = RArray(2)
            Rt8 = GArray(2)
            Rt12 = BArray(2)
            ' Trace with key 1 red = 10, key 2 red = 50 and F1Array = 70: step 1 gives 10 + 40 /
            ' 70 = 10.57, which rounds to 11, and step 70 gives exactly 50. With 0 and 255, step
            ' 35 gives 127.5, which rounds to the even value 128.
            Rr = CByte(Rt1 + (((Rt4 - Rt1) / F1Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt2 + (((Rt8 - Rt2) / F1Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt3 + (((Rt12 - Rt3) / F1Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        ' After the last Next, Zn is the first byte after the final blended entry. For FFast that
        ' is 313.
        Zero = CShort(Zn)
        Zn = Zero

        ' Key 2 is written again as its own entry, right after the blended entry that already
        ' rounds to it. The same happens for every key from 2 to 16.
        Rr = Rt4
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt8
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt12
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        ' Zero again holds the last byte written, so the next loop begins at the following entry.
        Zero = CShort(Zn)
        ik = 1

        ' Same pattern as the first segment, blending from key 2 (Rt4, Rt8, Rt12) to key 3, which
        ' is read from index 3.
        Span = F2Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt5 = RArray(3)
            Rt9 = GArray(3)
            Rt13 = BArray(3)
            Rr = CByte(Rt4 + (((Rt5 - Rt4) / F2Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt8 + (((Rt9 - Rt8) / F2Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt12 + (((Rt13 - Rt12) / F2Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt5
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt9
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt13
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' Blends key 3 into key 4 over StArray(3) entries.
        Span = F3Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt6 = RArray(4)
            Rt10 = GArray(4)
            Rt14 = BArray(4)
            Rr = CByte(Rt5 + (((Rt6 - Rt5) / F3Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt9 + (((Rt10 - Rt9) / F3Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt13 + (((Rt14 - Rt13) / F3Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt6
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt10
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt14
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' Blends key 4 into key 5, which is held in Rt7, Rt11 and Rt15.
        Span = F4Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt7 = RArray(5)
            Rt11 = GArray(5)
            Rt15 = BArray(5)
            Rr = CByte(Rt6 + (((Rt7 - Rt6) / F4Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt10 + (((Rt11 - Rt10) / F4Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt14 + (((Rt15 - Rt14) / F4Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt7
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt11
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt15
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' From key 6 onward the key colours sit in consecutive Rt triples. This segment blends
        ' Rt7/Rt11/Rt15 into Rt16 to Rt18.
        Span = F5Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt16 = RArray(6)
            Rt17 = GArray(6)
            Rt18 = BArray(6)
            Rr = CByte(Rt7 + (((Rt16 - Rt7) / F5Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt11 + (((Rt17 - Rt11) / F5Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt15 + (((Rt18 - Rt15) / F5Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt16
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt17
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt18
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F6Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt19 = RArray(7)
            Rt20 = GArray(7)
            Rt21 = BArray(7)
            Rr = CByte(Rt16 + (((Rt19 - Rt16) / F6Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt17 + (((Rt20 - Rt17) / F6Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt18 + (((Rt21 - Rt18) / F6Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt19
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt20
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt21
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' Blends key 7 into key 8. In the Fast routines this is the segment before the centre, and
        ' in FFast it has 3 entries.
        Span = F7Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt22 = RArray(8)
            Rt23 = GArray(8)
            Rt24 = BArray(8)
            Rr = CByte(Rt19 + (((Rt22 - Rt19) / F7Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt20 + (((Rt23 - Rt20) / F7Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt21 + (((Rt24 - Rt21) / F7Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt22
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt23
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt24
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' Centre segment, from key 8 to key 9. It is the longest in Fast6 to Fast9 (up to 138
        ' entries) and the shortest in FFast (2 entries).
        Span = F8Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt25 = RArray(9)
            Rt26 = GArray(9)
            Rt27 = BArray(9)
            Rr = CByte(Rt22 + (((Rt25 - Rt22) / F8Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt23 + (((Rt26 - Rt23) / F8Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt24 + (((Rt27 - Rt24) / F8Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt25
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt26
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt27
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F9Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt28 = RArray(10)
            Rt29 = GArray(10)
            Rt30 = BArray(10)
            Rr = CByte(Rt25 + (((Rt28 - Rt25) / F9Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt26 + (((Rt29 - Rt26) / F9Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt27 + (((Rt30 - Rt27) / F9Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt28
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt29
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt30
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F10Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt31 = RArray(11)
            Rt32 = GArray(11)
            Rt33 = BArray(11)
            Rr = CByte(Rt28 + (((Rt31 - Rt28) / F10Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt29 + (((Rt32 - Rt29) / F10Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt30 + (((Rt33 - Rt30) / F10Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt31
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt32
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt33
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F11Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt34 = RArray(12)
            Rt35 = GArray(12)
            Rt36 = BArray(12)
            Rr = CByte(Rt31 + (((Rt34 - Rt31) / F11Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt32 + (((Rt35 - Rt32) / F11Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt33 + (((Rt36 - Rt33) / F11Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt34
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt35
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt36
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F12Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt37 = RArray(13)
            Rt38 = GArray(13)
            Rt39 = BArray(13)
            Rr = CByte(Rt34 + (((Rt37 - Rt34) / F12Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt35 + (((Rt38 - Rt35) / F12Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt36 + (((Rt39 - Rt36) / F12Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt37
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt38
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt39
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F13Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt40 = RArray(14)
            Rt41 = GArray(14)
            Rt42 = BArray(14)
            Rr = CByte(Rt37 + (((Rt40 - Rt37) / F13Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt38 + (((Rt41 - Rt38) / F13Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt39 + (((Rt42 - Rt39) / F13Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt40
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt41
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt42
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        Span = F14Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt43 = RArray(15)
            Rt44 = GArray(15)
            Rt45 = BArray(15)
            Rr = CByte(Rt40 + (((Rt43 - Rt40) / F14Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt41 + (((Rt44 - Rt41) / F14Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt42 + (((Rt45 - Rt42) / F14Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        Rr = Rt43
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt44
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt45
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)
        ik = 1

        ' Last segment, with StArray(15) entries from key 15 to key 16. Key 16 is the colour
        ' GetPalette took from source entry 255.
        Span = F15Array * 4
        Ra = Zero + Span
        For Zn = Zero + 1 To Ra
            Rt46 = RArray(16)
            Rt47 = GArray(16)
            Rt48 = BArray(16)
            Rr = CByte(Rt43 + (((Rt46 - Rt43) / F15Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt44 + (((Rt47 - Rt44) / F15Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            Rr = CByte(Rt45 + (((Rt48 - Rt45) / F15Array) * ik))
            FilePut(z, Rr, Zn)
            Zn = Zn + 1
            FilePut(z, 0, Zn)
            ik = ik + 1

        Next
        Zero = CShort(Zn)
        Zn = Zero

        ' This final copy of key 16 is entry 255 for every StArray set shown here, at bytes 1045
        ' to 1048. That is the same place from which GetPalette reads its last key.
        Rr = Rt46
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt47
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        Rr = Rt48
        FilePut(z, Rr, Zn)
        Zn = Zn + 1
        FilePut(z, 0, Zn)
        Zero = CShort(Zn)


        ' Each BildPal call opens and closes its own file number, so the next transform routine
        ' can reuse TrName and the shared arrays straight away.
        FileClose(z)


    End Sub
End Module
