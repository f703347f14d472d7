' Shows eight palette slots as 256×50 strips and lets the user pick, replace or restore the
' palette behind each one. GorBMP fills one unmanaged buffer with a left-to-right index ramp, and
' all eight 8-bit indexed bitmaps wrap that buffer. Each DrawBMP_Paletter_N reads one slot's
' palette file and gives its bitmap that palette, so the strips differ only in color. A click
' stores the slot in shared globals (Pal_to_Remove, PaN, TrN, PalName), and ApplyChanges hands
' that to the main form in SelectedFormTag, either through the transform routines or by rebuilding
' its B-scan array and saving settings. Loading and restoring copy .pal files into PalDirAdd,
' rename the slot and repaint it through GorBMPNew and ReadPalFile.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Public Class dlgPalette
    ''' <summary>
    ''' Width and height of every strip in pixels. GorBMP and GorBMPNew size the pixel buffer from
    ''' their product, 256 × 50 = 12800, so they have to match the literal 256, 50 and stride 256
    ''' passed to the Bitmap constructors.
    ''' </summary>
    Dim Bred_bmp As Long = 256
    Dim Height_bmp As Long = 50
    ''' <summary>
    ''' Managed staging copy of the strip pixels, one palette index byte per pixel, copied into
    ''' pNyArr before the bitmaps are built.
    ''' </summary>
    Dim NyArray() As Byte
    ''' <summary>
    ''' The unmanaged pixels behind every strip bitmap. GorBMP and GorBMPNew fill it with the same
    ''' gradient, so it is allocated once and shared.
    ''' </summary>
    Dim pNyArr As System.IntPtr
    ''' <summary>
    ''' Each strip pixel is one byte that indexes a 256-entry palette, so giving a bitmap a new
    ''' palette recolors it without touching the pixels.
    ''' </summary>
    Dim format As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format8bppIndexed
    ''' <summary>
    ''' Channel bytes read from a palette file, with indices 0 to 256. They are shared by every read
    ''' routine, so each read overwrites only the entries it reaches and leaves the rest from the
    ''' previous file.
    ''' </summary>
    Dim R_Array(256) As Byte
    Dim G_Array(256) As Byte
    Dim B_Array(256) As Byte
    ''' <summary>
    ''' Set to the palette built last, by DrawBMP_Paletter_1 or ReadPalFile.
    ''' </summary>
    Dim MyPalette As System.Drawing.Imaging.ColorPalette
    ''' <summary>
    ''' One bitmap per slot. All eight wrap the same pixel buffer and differ only in their palette.
    ''' </summary>
    Dim PalBitmap1 As Bitmap
    Dim PalBitmap2 As Bitmap
    Dim PalBitmap3 As Bitmap
    Dim PalBitmap4 As Bitmap
    Dim PalBitmap5 As Bitmap
    Dim PalBitmap6 As Bitmap
    Dim PalBitmap7 As Bitmap
    Dim PalBitmap8 As Bitmap
    ''' <summary>
    ''' Recreated by each GorBMPNew call, so every slot repainted during a load or restore gets its
    ''' own bitmap object.
    ''' </summary>
    Dim PalBitmapNew As Bitmap
    Dim fs As FileStream
    Dim PrPalNr As String
    Dim C_PalName As String
    ''' <summary>
    ''' Path of the last strip image ReadPalFile saved, PalDirAdd followed by the slot digit and
    ''' .bmp.
    ''' </summary>
    Dim BmpToLoad As String
    Dim FormLoaded As Boolean
    Dim DefPalAddress As String
    ''' <summary>
    ''' File number set by GetNumer and then used by btnRestore_Click to open each default palette.
    ''' </summary>
    Dim FFile As Integer
    ''' <summary>
    ''' Holds the slot that was selected before btnRestore_Click walks all eight slots, so the
    ''' selection can be put back.
    ''' </summary>
    Dim SelDefNr As Int16

    ''' <summary>
    ''' Builds the eight strips, then frames the one whose file name equals PaN. PictureBox1 is made
    ''' 4 pixels wider and taller than a strip and placed 2 pixels up and left, so it shows as a
    ''' 2-pixel border around that strip.
    ''' </summary>
    Private Sub dlgPalette_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SplitContainer1.Panel1MinSize = 60
        SplitContainer1.Panel2MinSize = 25
        SplitContainer1.SplitterWidth = 8
        SplitContainer1.Panel2Collapsed = True
        GorBMP()
        DrawBMP_Paletter_1()
        DrawBMP_Paletter_2()
        DrawBMP_Paletter_3()
        DrawBMP_Paletter_4()
        DrawBMP_Paletter_5()
        DrawBMP_Paletter_6()
        DrawBMP_Paletter_7()
        DrawBMP_Paletter_8()
        PictureBox1.Height = pal1P.Height + 4
        PictureBox1.Width = pal1P.Width + 4
        ' These are independent Ifs, so if PaN names more than one slot the highest-numbered match
        ' wins. If PaN names no slot, Pal_to_Remove and the frame keep their previous values.
        If PaN = Pal1N Then
            Pal_to_Remove = 1
            PictureBox1.Top = pal1P.Top - 2
            PictureBox1.Left = pal1P.Left - 2
        End If
        If PaN = Pal2N Then
            Pal_to_Remove = 2
            PictureBox1.Top = pal2P.Top - 2
            PictureBox1.Left = pal2P.Left - 2
        End If
        If PaN = Pal3N Then
            Pal_to_Remove = 3
            PictureBox1.Top = pal3P.Top - 2
            PictureBox1.Left = pal3P.Left - 2
        End If
        If PaN = Pal4N Then
            Pal_to_Remove = 4
            PictureBox1.Top = pal4P.Top - 2
            PictureBox1.Left = pal4P.Left - 2
        End If
        If PaN = Pal5N Then
            Pal_to_Remove = 5
            PictureBox1.Top = pal5P.Top - 2
            PictureBox1.Left = pal5P.Left - 2
        End If
        If PaN = Pal6N Then
            Pal_to_Remove = 6
            PictureBox1.Top = pal6P.Top - 2
            PictureBox1.Left = pal6P.Left - 2
        End If
        If PaN = Pal7N Then
            Pal_to_Remove = 7
            PictureBox1.Top = pal7P.Top - 2
            PictureBox1.Left = pal7P.Left - 2
        End If
        If PaN = Pal8N Then
            Pal_to_Remove = 8
            PictureBox1.Top = pal8P.Top - 2
            PictureBox1.Left = pal8P.Left - 2
        End If
        ' Every DrawBMP_Paletter_N call leaves PalName pointing at its own slot file, so PalName
        ' has to be rebuilt from PaN after them.
        PalName = PalDirAdd + PaN
        SelectedFileName = PalName
    End Sub
    ''' <summary>
    ''' Pushes the current selection to the form held in SelectedFormTag. A nonzero TrN rebuilds
    ''' only the palette and its transform. A TrN of 0 rebuilds the B-scan array from the form's
    ''' sample and scan counts. For any other form type, only Label4 is updated before the settings
    ''' are saved.
    ''' </summary>
    Public Sub ApplyChanges()
        Dim ile As Long
        Label4.Text = PalName
        If TypeOf (SelectedFormTag) Is MainForm Then
            Dim f As MainForm = SelectedFormTag
            ' The transform branch returns here, before SaveToINI. It never sets the wait cursor,
            ' so skipping the reset at the end leaves nothing behind.
            If TrN <> 0 Then
                f.lblTrN.Text = TrN
                f.lblPalette.Text = PalName
                create_transform_fromThis_palette()
                f.RedrawPalBMP()
                f.GorBMP()
                f.DrawBMP_Paletter()
                Exit Sub 'wyjdz bo tylko zmiana palety!!!
            Else
                ' Set back to the default cursor at the end of the method, after SaveToINI.
                Me.Cursor = Cursors.WaitCursor
                'lub odswiezam calosc
                f.lblPalette.Text = PalName
                f.RedrawPalBMP()
                ' ile is taken from the main form's labels, which Sp_Samples and ScansBscan are
                ' reread from below, so BscanArray is sized for that form.
                ile = f.lblSampl.Text * f.lblScansBscan.Text
                Sp_Samples = f.lblSampl.Text
                ScansBscan = f.lblScansBscan.Text
                f.UppdateLocalSettings()
                ' ReDim takes the upper bound, so the array holds ile + 1 elements. For example,
                ' 512 samples by 100 scans gives indices 0 to 51200.
                ReDim BscanArray(ile)
                ' Equal counts pick the Cort builder. With ScansBscan 500 and Sp_Amount 400 the
                ' Cort builder runs; with 300 and 400 the plain one runs.
                If ScansBscan >= Sp_Amount Then f.CreatBscan_Array_Cort() Else f.CreatBscan_Array()

                f.GorBMP()
                f.DrawBMP_Paletter()
            End If
        End If
        MDIParent1.SaveToINI()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Takes the transform number stored for the selected slot and runs the shared palette and
    ''' transform routines. When that number is nonzero, it also rewrites the work file at PalName
    ''' and rebuilds the main form's B-scan. A Pal_to_Remove outside 1 to 8 leaves TrN as it was.
    ''' </summary>
    Private Sub create_transform_fromThis_palette()
        If Pal_to_Remove = 1 Then TrN = Pal1T
        If Pal_to_Remove = 2 Then TrN = Pal2T
        If Pal_to_Remove = 3 Then TrN = Pal3T
        If Pal_to_Remove = 4 Then TrN = Pal4T
        If Pal_to_Remove = 5 Then TrN = Pal5T
        If Pal_to_Remove = 6 Then TrN = Pal6T
        If Pal_to_Remove = 7 Then TrN = Pal7T
        If Pal_to_Remove = 8 Then TrN = Pal8T
        CreateFilePalette_transform()
        SelectedPalette_Palette() 'sprawdz jaka paleta
        ReadPalette()
        If TrN <> 0 Then
            ' workFile_PT is pointed at PalName, and any file already there is removed before
            ' CreateFilePalette and DoGradient run.
            workFile_PT = PalName
            FillArray_PT() 'zapelnij tablice transformacji palety
            If System.IO.File.Exists(workFile_PT) Then Kill(workFile_PT)
            CreateFilePalette() 'utworz plik palety tr =?.pal
            DoGradient() 'stworz plik ekstremow
            If TypeOf (SelectedFormTag) Is MainForm Then
                Dim f As MainForm = SelectedFormTag
                Dim ile As Long
                f.RedrawPalBMP()
                ile = f.lblSampl.Text * f.lblScansBscan.Text
                ReDim BscanArray(ile)
                ' This comparison is strict, so ScansBscan equal to Sp_Amount takes
                ' CreatBscan_Array here, while ApplyChanges picks the Cort builder for equal
                ' counts.
                If ScansBscan > Sp_Amount Then f.CreatBscan_Array_Cort() Else f.CreatBscan_Array()

                f.GorBMP()
                f.DrawBMP_Paletter()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads slot 1's palette file into a 256-color palette and attaches it to PalBitmap1, which
    ''' GorBMP must already have created. Entries are four bytes wide starting at byte position 25,
    ''' since FileGet positions are 1-based. The three loops read red, green and blue at offsets 0,
    ''' 1 and 2 of each entry and skip the fourth byte.
    ''' </summary>
    Private Sub DrawBMP_Paletter_1()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal1N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        ' The bound LOF - 4 decides how many entries are read. For a 1048-byte file, red is read
        ' at 25, 29, … 1041, filling indices 0 to 254, and index 255 keeps what the array already
        ' held.
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        ' ColorPalette has no public constructor, so a throwaway 1×1 indexed bitmap supplies a
        ' 256-entry palette and is then disposed.
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            ' Every color is forced fully opaque, and the file's fourth byte plays no part.
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        ' Only slot 1 stores its palette in MyPalette; the other slot routines leave it alone.
        MyPalette = MyPalette1
        ' Bitmap.Palette returns a copy, so the edited palette only takes effect when it is
        ' assigned back like this.
        PalBitmap1.Palette = MyPalette1
        pal1P.Image = PalBitmap1
        pal1P.Refresh()
    End Sub

    ''' <summary>
    ''' Same file read and palette build as DrawBMP_Paletter_1, for slot 2's file and PalBitmap2.
    ''' Like every slot routine, it leaves PalName set to its own file.
    ''' </summary>
    Private Sub DrawBMP_Paletter_2()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal2N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap2.Palette = MyPalette1
        pal2P.Image = PalBitmap2
        pal2P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 3 and PalBitmap3.
    ''' </summary>
    Private Sub DrawBMP_Paletter_3()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal3N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap3.Palette = MyPalette1
        pal3P.Image = PalBitmap3
        pal3P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 4 and PalBitmap4.
    ''' </summary>
    Private Sub DrawBMP_Paletter_4()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal4N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap4.Palette = MyPalette1
        pal4P.Image = PalBitmap4
        pal4P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 5 and PalBitmap5.
    ''' </summary>
    Private Sub DrawBMP_Paletter_5()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal5N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap5.Palette = MyPalette1
        pal5P.Image = PalBitmap5
        pal5P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 6 and PalBitmap6.
    ''' </summary>
    Private Sub DrawBMP_Paletter_6()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal6N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap6.Palette = MyPalette1
        pal6P.Image = PalBitmap6
        pal6P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 7 and PalBitmap7.
    ''' </summary>
    Private Sub DrawBMP_Paletter_7()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal7N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next
        PalBitmap7.Palette = MyPalette1
        pal7P.Image = PalBitmap7
        pal7P.Refresh()
    End Sub
    ''' <summary>
    ''' Same read and build as DrawBMP_Paletter_1, for slot 8 and PalBitmap8. It runs last in Load
    ''' and UpdatePalette, so PalName ends on slot 8's file.
    ''' </summary>
    Private Sub DrawBMP_Paletter_8()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        PalName = PalDirAdd + Pal8N
        ff = FreeFile()
        FileOpen(ff, PalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next

        PalBitmap8.Palette = MyPalette1
        pal8P.Image = PalBitmap8
        pal8P.Refresh()
    End Sub
    ''' <summary>
    ''' Fills the strip pixels and wraps them in the eight slot bitmaps. Every row holds indices 0
    ''' to 255 from left to right, so pixel x shows palette entry x and each strip renders its
    ''' palette as a horizontal ramp. The outer loop only counts the 50 rows; y is not used inside.
    ''' </summary>
    Private Sub GorBMP()
        Dim IValue As Byte
        Dim Ile As Long
        Dim y As Long
        Ile = Bred_bmp * Height_bmp
        ' ReDim gives 12801 bytes for 12800 pixels. The extra byte is copied too but lies past the
        ' last pixel the bitmaps read.
        ReDim NyArray(Ile)
        Dim XX As Long
        XX = 0
        For y = Height_bmp - 1 To 0 Step -1
            Dim XY As Long
            Dim XZ As Long
            XY = 0
            For XZ = 0 To Bred_bmp - 1
                IValue = XY
                NyArray(XX) = IValue
                XY += 1
                XX += 1
            Next
        Next y
        ' The buffer is allocated only on the first call. Later calls of GorBMP or GorBMPNew
        ' overwrite the same 12801-byte block with identical values, which the existing bitmaps
        ' already point at.
        If pNyArr = IntPtr.Zero Then pNyArr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Byte)) * NyArray.Length)
        System.Runtime.InteropServices.Marshal.Copy(NyArray, 0, pNyArr, NyArray.Length)
        ' This Bitmap constructor wraps the memory at pNyArr without copying it, so the block has
        ' to stay allocated while any strip bitmap is in use. The stride of 256 equals the width
        ' because each pixel is one byte.
        PalBitmap1 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap2 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap3 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap4 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap5 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap6 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap7 = New Bitmap(256, 50, 256, format, pNyArr)
        PalBitmap8 = New Bitmap(256, 50, 256, format, pNyArr)
    End Sub
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ApplyChanges()
    End Sub

    ''' <summary>
    ''' Makes slot 1 the selection by setting the shared slot index, file name and transform number.
    ''' It then moves the frame onto this strip and applies the choice at once.
    ''' </summary>
    Private Sub pal1P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal1P.Click
        Pal_to_Remove = 1
        PaN = Pal1N
        TrN = Pal1T
        ' A TrN of 0 uses the palette file as stored. Any other value points at the transformed
        ' copy under the tr folder, named by the transform number followed by the palette name.
        ' For example, TrN 3 with Pal1N "pal1.pal" gives ...\TormeNo\GPRpal\prog\tr\3pal1.pal.
        If TrN = 0 Then
            PalName = PalDirAdd + Pal1N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal1N
        End If
        PictureBox1.Top = pal1P.Top - 2
        PictureBox1.Left = pal1P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 2 version of pal1P_Click. The path rule described there applies, with Pal2N and Pal2T.
    ''' </summary>
    Private Sub pal2P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal2P.Click
        Pal_to_Remove = 2
        PaN = Pal2N
        TrN = Pal2T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal2N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal2N
        End If
        PictureBox1.Top = pal2P.Top - 2
        PictureBox1.Left = pal2P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 3 version of pal1P_Click, using Pal3N and Pal3T.
    ''' </summary>
    Private Sub pal3P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal3P.Click
        Pal_to_Remove = 3
        PaN = Pal3N
        TrN = Pal3T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal3N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal3N
        End If
        PictureBox1.Top = pal3P.Top - 2
        PictureBox1.Left = pal3P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 4 version of pal1P_Click, using Pal4N and Pal4T.
    ''' </summary>
    Private Sub pal4P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal4P.Click
        Pal_to_Remove = 4
        PaN = Pal4N
        TrN = Pal4T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal4N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal4N
        End If
        PictureBox1.Top = pal4P.Top - 2
        PictureBox1.Left = pal4P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 5 version of pal1P_Click, using Pal5N and Pal5T.
    ''' </summary>
    Private Sub pal5P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal5P.Click
        Pal_to_Remove = 5
        PaN = Pal5N
        TrN = Pal5T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal5N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal5N
        End If
        PictureBox1.Top = pal5P.Top - 2
        PictureBox1.Left = pal5P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 6 version of pal1P_Click, using Pal6N and Pal6T.
    ''' </summary>
    Private Sub pal6P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal6P.Click
        Pal_to_Remove = 6
        PaN = Pal6N
        TrN = Pal6T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal6N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal6N
        End If
        PictureBox1.Top = pal6P.Top - 2
        PictureBox1.Left = pal6P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 7 version of pal1P_Click, using Pal7N and Pal7T.
    ''' </summary>
    Private Sub pal7P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal7P.Click
        Pal_to_Remove = 7
        PaN = Pal7N
        TrN = Pal7T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal7N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal7N
        End If
        PictureBox1.Top = pal7P.Top - 2
        PictureBox1.Left = pal7P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Slot 8 version of pal1P_Click, using Pal8N and Pal8T.
    ''' </summary>
    Private Sub pal8P_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pal8P.Click
        Pal_to_Remove = 8
        PaN = Pal8N
        TrN = Pal8T
        If TrN = 0 Then
            PalName = PalDirAdd + Pal8N
        Else
            PalName = AppFPath + "\TormeNo\GPRpal\prog\tr\" + CStr(TrN) + Pal8N
        End If
        PictureBox1.Top = pal8P.Top - 2
        PictureBox1.Left = pal8P.Left - 2
        ApplyChanges()
    End Sub
    ''' <summary>
    ''' Lets the user pick a .pal file and checks its size and RIFF signature. It copies the file
    ''' into PalDirAdd when it lives elsewhere, gives its name to the selected slot, and repaints
    ''' and applies that slot. The slot's transform number is left as it was.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Fn As Integer
        Dim dbf_name As String
        Dim dbf_in As String
        Dim dbf_out As String
        Dim dbf_dir As String
        Dim barr(10) As Byte
        Dim Lof_d As Long
        OpenPal.Filter = "(*.pal)|*.pal"
        OpenPal.InitialDirectory = PalDirAdd
        OpenPal.FileName = ""
        OpenPal.ShowDialog()
        If OpenPal.FileName <> "" Then
            OpenPalName = OpenPal.FileName
            Fn = FreeFile()
            FileOpen(Fn, OpenPalName, OpenMode.Binary)
            Lof_d = LOF(Fn)
            ' The order of the checks sets the message. A 20-byte file reports empty, a 500-byte
            ' file reports corrupted, and only files of 1000 bytes or more go on.
            If Lof_d <= 25 Then
                MsgBox("Empty file.")
                FileClose(Fn)
                Exit Sub
            End If
            If Lof_d < 1000 Then
                MsgBox("File is corrupted.")
                FileClose(Fn)
                Exit Sub
            End If
            ' barr has 11 elements, so this reads the first 11 bytes, of which only the first four
            ' are checked.
            FileGet(Fn, barr, 1, False)
            FileClose(Fn)
            If barr(0) <> 82 Or barr(1) <> 73 Or barr(2) <> 70 Or barr(3) <> 70 Then 'index_h(1)='R' index_h(2)='I' index_h(3)='F' index_h(4)='F'
                MsgBox("Not a MS format.")
                Exit Sub
            End If
            dbf_name = My.Computer.FileSystem.GetName(OpenPal.FileName)
            dbf_dir = My.Computer.FileSystem.GetParentPath(OpenPal.FileName) + "\"
            dbf_in = OpenPal.FileName
            dbf_out = PalDirAdd + dbf_name
            ' This is an exact string match, so the copy is skipped only when the parent path plus
            ' a backslash equals PalDirAdd character for character.
            If dbf_dir <> PalDirAdd Then
                If Not (System.IO.File.Exists(dbf_out)) Then
                    System.IO.File.Copy(dbf_in, dbf_out)
                Else
                    If (MsgBox("Name already in use," + Chr(10) + "replace existing file?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then
                        Kill(dbf_out)
                        dbf_out = PalDirAdd + dbf_name
                        System.IO.File.Copy(dbf_in, dbf_out)
                    Else
                        ' Cancelling the replace jumps past everything else, so the slot name,
                        ' PalName and the main form stay unchanged.
                        GoTo 10
                    End If
                End If
            End If
            PalName = dbf_out
            PaN = My.Computer.FileSystem.GetName(dbf_out)

            ' Only the selected slot takes the new name. A Pal_to_Remove outside 1 to 8 changes
            ' none of them.
            If Pal_to_Remove = 1 Then Pal1N = dbf_name
            If Pal_to_Remove = 2 Then Pal2N = dbf_name
            If Pal_to_Remove = 3 Then Pal3N = dbf_name
            If Pal_to_Remove = 4 Then Pal4N = dbf_name
            If Pal_to_Remove = 5 Then Pal5N = dbf_name
            If Pal_to_Remove = 6 Then Pal6N = dbf_name
            If Pal_to_Remove = 7 Then Pal7N = dbf_name
            If Pal_to_Remove = 8 Then Pal8N = dbf_name

            ' GorBMPNew reads OpenPalName, which is the file as picked rather than the copy in
            ' PalDirAdd. Once the copy is made, both hold the same bytes.
            GorBMPNew()
            ApplyChanges()
        End If
10:
    End Sub

    ''' <summary>
    ''' Builds the same index gradient as GorBMP into the shared buffer and a new bitmap, then
    ''' loads the palette of OpenPalName into it for the selected slot.
    ''' </summary>
    Public Sub GorBMPNew()
        Dim IValue As Byte
        Dim Ile As Long
        Dim y As Long
        Ile = Bred_bmp * Height_bmp
        ReDim NyArray(Ile)
        Dim XX As Long
        XX = 0
        For y = Height_bmp - 1 To 0 Step -1
            Dim XY As Long
            Dim XZ As Long
            XY = 0
            For XZ = 0 To Bred_bmp - 1
                IValue = XY
                NyArray(XX) = IValue
                XY += 1
                XX += 1
            Next
        Next y
        If pNyArr = IntPtr.Zero Then pNyArr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Byte)) * NyArray.Length)
        System.Runtime.InteropServices.Marshal.Copy(NyArray, 0, pNyArr, NyArray.Length)
        'UWAGA tu wyliczam nowa palete z wczytanego pliku
        PalBitmapNew = New Bitmap(256, 50, 256, format, pNyArr)
        ' PalBitmapNew has to exist before this call, because ReadPalFile assigns its palette.
        ReadPalFile()
    End Sub
    ''' <summary>
    ''' Uses the same entry layout and loop bounds as DrawBMP_Paletter_1, but reads from OpenPalName
    ''' and sends the result to whichever slot Pal_to_Remove names. That slot's picture box takes
    ''' PalBitmapNew, and the strip is written to PalDirAdd plus the slot digit and .bmp; slot 4
    ''' gives 4.bmp, for example.
    ''' </summary>
    Private Sub ReadPalFile()
        Dim B As Byte
        Dim bb As Int16
        Dim B1 As Bitmap
        Dim bg As Int16
        Dim I As Integer
        Dim ff As Integer
        Dim XX As Int16
        Dim YY As Int16
        Dim MyPalette1 As System.Drawing.Imaging.ColorPalette
        Dim dbf As Int16
        Dim IPpos As Int16
        IPpos = 25
        XX = 0 : YY = 0
        ff = FreeFile()
        FileOpen(ff, OpenPalName, OpenMode.Binary)
        For YY = IPpos To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            R_Array(XX) = B
            XX += 1
        Next YY

        XX = 0
        For YY = IPpos + 1 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            G_Array(XX) = B
            XX += 1
        Next YY
        XX = 0
        For YY = IPpos + 2 To LOF(ff) - 4 Step 4
            FileGet(ff, B, YY)
            B_Array(XX) = B
            XX += 1
        Next YY
        FileClose(ff)
        B1 = New Bitmap(1, 1, format)
        MyPalette1 = B1.Palette
        B1.Dispose()
        For I = 0 To 255
            dbf = R_Array(I)
            bg = G_Array(I)
            bb = B_Array(I)
            MyPalette1.Entries(I) = Color.FromArgb(255, dbf, bg, bb)
        Next I
        MyPalette = MyPalette1
        PalBitmapNew.Palette = MyPalette1
        If Pal_to_Remove = 1 Then
            pal1P.Image = PalBitmapNew
            ' File.Delete does not fail when the file is absent, so the first save for a slot
            ' works too.
            System.IO.File.Delete(PalDirAdd + "1.bmp")
            pal1P.Image.Save(PalDirAdd + "1.bmp")
            BmpToLoad = PalDirAdd + "1.bmp"
        End If
        If Pal_to_Remove = 2 Then
            pal2P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "2.bmp")
            pal2P.Image.Save(PalDirAdd + "2.bmp")
            BmpToLoad = PalDirAdd + "2.bmp"
        End If
        If Pal_to_Remove = 3 Then
            pal3P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "3.bmp")
            pal3P.Image.Save(PalDirAdd + "3.bmp")
            BmpToLoad = PalDirAdd + "3.bmp"
        End If
        If Pal_to_Remove = 4 Then
            pal4P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "4.bmp")
            pal4P.Image.Save(PalDirAdd + "4.bmp")
            BmpToLoad = PalDirAdd + "4.bmp"
        End If
        If Pal_to_Remove = 5 Then
            pal5P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "5.bmp")
            pal5P.Image.Save(PalDirAdd + "5.bmp")
            BmpToLoad = PalDirAdd + "5.bmp"
        End If
        If Pal_to_Remove = 6 Then
            pal6P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "6.bmp")
            pal6P.Image.Save(PalDirAdd + "6.bmp")
            BmpToLoad = PalDirAdd + "6.bmp"
        End If
        If Pal_to_Remove = 7 Then
            pal7P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "7.bmp")
            pal7P.Image.Save(PalDirAdd + "7.bmp")
            BmpToLoad = PalDirAdd + "7.bmp"
        End If
        If Pal_to_Remove = 8 Then
            pal8P.Image = PalBitmapNew
            System.IO.File.Delete(PalDirAdd + "8.bmp")
            pal8P.Image.Save(PalDirAdd + "8.bmp")
            BmpToLoad = PalDirAdd + "8.bmp"
        End If
    End Sub

    ''' <summary>
    ''' Hover feedback: a strip takes a sunken Fixed3D border while the pointer moves over it and
    ''' goes back to FixedSingle when the pointer leaves.
    ''' </summary>
    Private Sub pal1P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal1P.MouseLeave
        pal1P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Every other strip is set back to FixedSingle, so at most one strip looks sunken at a time.
    ''' </summary>
    Private Sub pal1P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal1P.MouseMove
        pal1P.BorderStyle = BorderStyle.Fixed3D
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal2P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal2P.MouseLeave
        pal2P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal2P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal2P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.Fixed3D
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal3P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal3P.MouseLeave
        pal3P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal3P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal3P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.Fixed3D
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal4P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal4P.MouseLeave
        pal4P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal4P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal4P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.Fixed3D
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Handles pal5P's leave event despite its name. Sel6_MouseLeave further down does the same for
    ''' pal6P.
    ''' </summary>
    Private Sub Sel5_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal5P.MouseLeave
        pal5P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal5P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal5P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.Fixed3D
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal6P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal6P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.Fixed3D
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal7P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal7P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.Fixed3D
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal8P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal8P.MouseLeave
        pal8P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal8P_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pal8P.MouseMove
        pal1P.BorderStyle = BorderStyle.FixedSingle
        pal2P.BorderStyle = BorderStyle.FixedSingle
        pal3P.BorderStyle = BorderStyle.FixedSingle
        pal4P.BorderStyle = BorderStyle.FixedSingle
        pal5P.BorderStyle = BorderStyle.FixedSingle
        pal6P.BorderStyle = BorderStyle.FixedSingle
        pal7P.BorderStyle = BorderStyle.FixedSingle
        pal8P.BorderStyle = BorderStyle.Fixed3D
    End Sub
    Private Sub Sel6_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal6P.MouseLeave
        pal6P.BorderStyle = BorderStyle.FixedSingle
    End Sub
    Private Sub pal7P_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pal7P.MouseLeave
        pal7P.BorderStyle = BorderStyle.FixedSingle
    End Sub

    ''' <summary>
    ''' Rebuilds all eight strips from their current file names, as the Load handler does, but
    ''' leaves the frame and Pal_to_Remove alone. Afterwards PalName points at slot 8's file, set by
    ''' the last DrawBMP_Paletter_8 call.
    ''' </summary>
    Public Sub UpdatePalette()
        GorBMP()
        DrawBMP_Paletter_1()
        DrawBMP_Paletter_2()
        DrawBMP_Paletter_3()
        DrawBMP_Paletter_4()
        DrawBMP_Paletter_5()
        DrawBMP_Paletter_6()
        DrawBMP_Paletter_7()
        DrawBMP_Paletter_8()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub SplitContainer1_Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel1.Paint

    End Sub

    Private Sub Ls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The only result the caller uses is FFile, set to FreeFile() + 10. The byte read from
    ''' MyTmpFile goes into a local array and is dropped. If the open or read fails, FFile keeps
    ''' that number and the file is closed.
    ''' </summary>
    Private Sub GetNumer()
        Dim ByteArr(0) As Byte
        Try
            FFile = FreeFile() + 10
            FileOpen(FFile, MyTmpFile, OpenMode.Binary)
            FileGet(FFile, ByteArr(0), 1)
            FileClose(FFile)
        Catch ex As Exception
            FileClose(FFile)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the eight default palettes over the working copies in PalDirAdd and resets each
    ''' slot's name and transform number to 0. It repaints each slot, then reselects the slot that
    ''' was active before and applies it.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dbf_name As String
        Dim dbf_in As String
        Dim dbf_out As String
        Dim barr(10) As Byte
        Dim Lof_d As Long
        Dim c As Int16
        SelDefNr = Pal_to_Remove
        For c = 1 To 8
            ' Pal_to_Remove steps through every slot because ReadPalFile, called from GorBMPNew,
            ' paints and saves whichever slot it names.
            Pal_to_Remove = c
            ' Each slot c is restored from palc.pal in the def folder. For example, slot 3 comes
            ' from ...\TormeNo\GPRpal\prog\def\pal3.pal.
            DefPalAddress = AppFPath + "\" + "TormeNo\GPRpal\prog\def\pal" + CStr(c) + ".pal"
            OpenPalName = DefPalAddress
            ' FFile has to be set by GetNumer before the open below uses it.
            GetNumer()
            FileOpen(FFile, OpenPalName, OpenMode.Binary)
            Lof_d = LOF(FFile)
            FileGet(FFile, barr, 1, False)
            FileClose(FFile)
            dbf_name = My.Computer.FileSystem.GetName(DefPalAddress)
            dbf_in = DefPalAddress
            dbf_out = PalDirAdd + dbf_name
            ' Overwrite is allowed here, so existing working copies are replaced without asking,
            ' unlike in btnLoad_Click.
            System.IO.File.Copy(dbf_in, dbf_out, True)
            PalName = dbf_out
            If Pal_to_Remove = 1 Then
                Pal1N = dbf_name
                Pal1T = 0 'domyslnie 0
            End If
            If Pal_to_Remove = 2 Then
                Pal2N = dbf_name
                Pal2T = 0
            End If
            If Pal_to_Remove = 3 Then
                Pal3N = dbf_name
                Pal3T = 0
            End If
            If Pal_to_Remove = 4 Then
                Pal4N = dbf_name
                Pal4T = 0
            End If
            If Pal_to_Remove = 5 Then
                Pal5N = dbf_name
                Pal5T = 0
            End If
            If Pal_to_Remove = 6 Then
                Pal6N = dbf_name
                Pal6T = 0
            End If
            If Pal_to_Remove = 7 Then
                Pal7N = dbf_name
                Pal7T = 0
            End If
            If Pal_to_Remove = 8 Then
                Pal8N = dbf_name
                Pal8T = 0
            End If
            ' OpenPalName still holds the default file path, so the strip is painted from the def
            ' folder copy.
            GorBMPNew()
        Next
        ' The selection returns to the slot chosen before, under its default name palN.pal.
        Pal_to_Remove = SelDefNr
        PaN = "pal" + CStr(SelDefNr) + ".pal"
        PalName = PalDirAdd + PaN
        ' TrN is not changed by the restore, so ApplyChanges branches on the value it held before
        ' the restore.
        ApplyChanges()
    End Sub

    Private Sub SS_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SS.ItemClicked

    End Sub

    ''' <summary>
    ''' Closes the dialog. Choices made here were already applied when each strip was clicked,
    ''' loaded or restored.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
