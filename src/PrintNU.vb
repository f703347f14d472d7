' Prints a stretch of traces as a colour image, one page per printed sheet. Loading the form calls
' GetSettingsPrinter, which reads the trace file, palette file and scaling values from the active
' MainForm's labels, builds the colour table, and calls PrintDoc. PrintDoc has StartPrinting check
' the start trace and page count, then shows the print dialog. Each PrintPage event chooses the
' page's first trace and has CreateImage read those traces from the binary file. CreateImage turns
' every sample into a palette byte and draws the bitmap that the page handler lays out. The page
' and trace counters are form fields that each step reads and updates in turn.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic

Public Class PrintNu
    Inherits System.Windows.Forms.Form


    Private Structure POINTAPI
        Dim X As Integer
        Dim y As Integer
    End Structure
    Private Structure MSG
        Dim hwnd As Integer
        Dim Message As Integer
        Dim wParam As Integer
        Dim lParam As Integer
        Dim time As Integer
        Dim pt As POINTAPI
    End Structure
    Private Declare Auto Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    ''' <summary>
    ''' Raster operation code for BitBlt that copies the source rectangle straight to the
    ''' destination.
    ''' </summary>
    Private Const SRCCOPY As Integer = &HCC0020
    Private Message As MSG
    ''' <summary>
    ''' Zero-based count of pages already printed; document_PrintPage uses it to find each page's
    ''' first trace.
    ''' </summary>
    Private PageNumber As Integer
    Private strVertPath, strGorizPath As String
    Private lngFileFormat As Drawing.Imaging.ImageFormat
    Private bmp As Bitmap
    Private WithEvents SampleDoc As System.Drawing.Printing.PrintDocument
    Private WithEvents docToPrint As New System.Drawing.Printing.PrintDocument
    Private PaperSett As Printing.PageSettings
    Private OpenNewFile As Boolean
    Private Pdf_name As String
    Private ItWasLoad As Boolean
    Private GorRulPrint_Width As Single
    Private XGridArrayPrint() As Single
    Private LogValPrint() As String
    Private DoPrint As Boolean = False
    ''' <summary>
    ''' ScanStrart is the one-based first trace of the first page; ScanEnd is that trace plus the
    ''' traces per page.
    ''' </summary>
    Private ScanStrart, ScanEnd As Long
    ''' <summary>
    ''' Traces per page, taken from txtTPage; it is the width of the full-page bitmap.
    ''' </summary>
    Private ScansPage As Integer
    Private MyTmpFile_P As String
    ''' <summary>
    ''' One trace's record in the file holds Sp_Samples values followed by 4 more, so this buffer
    ''' holds Sp_Samples + 4 singles per trace.
    ''' </summary>
    Private BscanArrayP() As Single
    Private TempFileStartP As Long
    Private VertStep As Int16
    Private mainFont As Font
    Private textStyle_Left As New FontStyle
    Private textFormat_Left As StringFormat
    Private textArea_left As Rectangle
    Private textArea As Rectangle
    Private textFormat As StringFormat
    Private RangeStep_Left As Int16
    Private DepP, RangeStep_Depth As Single

    Private AmountSteps_Left As Int16
    Private RullCoff As Single
    Private Wigg_Wind As Long
    Private ScansBscan_10 As Single
    Private format_Pix As Imaging.PixelFormat = Imaging.PixelFormat.Format8bppIndexed
    Private fs As System.IO.FileStream
    Private bmpWidth As Integer
    ''' <summary>
    ''' Starts as the sample count when the form is built and is set again for every page, so the
    ''' bitmap height is one pixel per sample.
    ''' </summary>
    Private bmpHeight As Integer = Sp_Samples
    Private MyBitmap As Bitmap
    Private width_b, height_b As Integer
    Private img1, img2 As Image
    Private MyPaletteP As String
    Private DA_size As Long
    ''' <summary>
    ''' One palette index per pixel, filled trace by trace; the 8bpp bitmap is built straight on top
    ''' of it.
    ''' </summary>
    Private ToBmpArrayP() As Byte
    Private CortWidth As Integer
    ''' <summary>
    ''' 257 elements (0 to 256); the palette readers fill one entry per 4-byte colour record in the
    ''' file.
    ''' </summary>
    Private R_ArrayP(256) As Byte
    Private G_ArrayP(256) As Byte
    Private B_ArrayP(256) As Byte
    Private formatPal As Imaging.PixelFormat = Imaging.PixelFormat.Format8bppIndexed
    Private MarkerArray_lock() As Int16
    ''' <summary>
    ''' PagePrint is the number of pages to print; index is the one-based first trace of the page
    ''' being rendered.
    ''' </summary>
    Private PagePrint As Integer, index As Long
    Private PageNr As Integer
    Private strFilePath As String
    Private NewImage As Image
    ''' <summary>
    ''' Traces from the current page's first trace to the end of the file; it decides whether a full
    ''' page or only the remainder is read.
    ''' </summary>
    Private LastTraces As Long
    Private PrinterSettingsOK As Boolean
    Private markers_array() As Long
    Private W_A_val, W_Spn_val, W_Sck_val, W_Skp_val, AmWig_val As Long
    Private W_Ch_val As Int16
    Private Sp_Samples_val As Int16
    Private y_step_wigg, x_step_wigg, Max_Y_val As Single
    Private NewWiggArray() As Single
    Private BigWiggleArray() As Single
    Private ArWD() As Single
    Private ProVal As Single
    Private BendPoints As New List(Of Point)
    Private tension As Single = 0.0F
    Private DrawWiggle As Boolean
    Private PDFName As String

    Private MyPaletteWiggle As ColorPalette
    Private WigglArray() As Single
    Private SizeS, MarkStep As Long
    Private latArrayLoc(), lotArrayLoc() As Single
    Private EastArrayLoc(), NorthArrayLoc() As Double
    Private GPSMarkerloc() As Int16

    Public Sub New()
        InitializeComponent()
        ' docToPrint has no Handles clause, so its PrintPage event is wired here; without this
        ' line printing would produce blank pages.
        AddHandler docToPrint.PrintPage, AddressOf document_PrintPage
        AddHandler picWigg.Paint, AddressOf picWigg_Paint
    End Sub

    ''' <summary>
    ''' Reads the page settings; PrinterSettingsOK tells whether they can be printed.
    ''' </summary>
    Private Sub StartPrinting()
        ' Cleared first so that every early Exit Sub leaves the settings refused.
        PrinterSettingsOK = False
        ' GetSettingsPrinter has already tested SelectedFormTag; it is set again here from
        ' whichever child window is active now.
        SelectedFormTag = MDIParent1.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            Dim frmChild As MainForm
            frmChild = CType(SelectedFormTag, MainForm)
            Dim Wigg As Long = Val(txtTPage.Text)
            ScanStrart = Fix(Val(txtTStart.Text))
            ' Trace numbers are one-based, so zero or a negative entry becomes 1 and is written
            ' back to the box.
            If ScanStrart <= 0 Then
                ScanStrart = 1
                txtTStart.Text = ScanStrart
            End If
            If ScanStrart >= Sp_Amount Then
                MsgBox("Enter proper value for start trace!", vbExclamation + vbOKOnly)
                Exit Sub
            End If

            ' Start plus traces per page minus start, so ScansPage equals the txtTPage value
            ' unless the start was changed to 1 above.
            ScanEnd = Val(txtTStart.Text) + Val(txtTPage.Text)
            ScansPage = ScanEnd - ScanStrart
            If ScansPage <= 1 Then
                MsgBox("Enter proper value for start trace!", vbExclamation + vbOKOnly)
                Exit Sub
            End If
            ForPrint.TraceStartPrint = 0
            LastTraces = Sp_Amount - ScanStrart

            ' If neither radio button is checked, PagePrint keeps its previous value.
            If BscWigg = 0 Then
                If rbP1.Checked Then
                    PagePrint = 1
                End If
                If rbPAll.Checked Then
                    ' All pages is the ceiling of the traces from the start trace on over traces per
                    ' page; for example, 1000 traces from trace 1 at 300 per page gives 4 pages.
                    PagePrint = Math.Ceiling(LastTraces / ScansPage)
                    pb.Maximum = PagePrint
                    pb.Minimum = 0
                    pb.Value = 0
                End If

            End If
            If BscWigg = 1 Then
                If rbP1.Checked Then
                    PagePrint = 1
                End If
                If rbPAll.Checked Then
                    ' Fix rounds down, so a final partial page is dropped; for example, 1000
                    ' traces at 300 per page gives 3 pages.
                    PagePrint = Fix(LastTraces / AmWig_val)
                    pb.Maximum = PagePrint
                    pb.Minimum = 0
                    pb.Value = 0
                End If

            End If
            PrinterSettingsOK = True
        End If
    End Sub

    Private Sub CreateImage()
        ' One progress step per rendered page; the bar is only shown when more than one page is
        ' printed.
        If pb.Visible Then
            pb.Value = pb.Value + 1
        End If

        bmpWidth = ScansPage
        height_b = ScansPage
        width_b = Sp_Samples
        DA_size = (height_b * width_b)
        ' One byte per pixel: traces times samples, plus the extra element that ReDim's upper
        ' bound adds.
        ReDim ToBmpArrayP(DA_size)

        ' A whole page still fits before the end of the file, so the full-page reader is used; for
        ' example, 1000 traces with the page at trace 901 leave 99, fewer than 300, so the
        ' remainder reader runs instead.
        If ScansPage < LastTraces Then
            CreatBscan_Array()
        End If
        If ScansPage >= LastTraces Then
            CreatBscan_Array_Cort()
        End If

    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Public Sub GetSettingsPrinter()
        pb.Visible = False
        pb.Value = 0
        TextBox3.Text = My.Computer.FileSystem.GetName(OpenFileName)
        TextBox4.Text = "File generated by PelmeLin® Viewer www.vendor.example"

        ' Resets the marker list to a single element.
        ReDim markers_array(0)


        ForPrint.TraceStartPrint = 0
        LastTraces = Sp_Amount
        PrinterSettingsOK = False
        If TypeOf SelectedFormTag Is MainForm Then
            Dim frmChild As MainForm
            frmChild = CType(SelectedFormTag, MainForm)
            ' The start trace follows the main window's horizontal scroll position, with a minimum
            ' of 1.
            ScanStrart = frmChild.HS.Value
            If ScanStrart <= 0 Then
                ScanStrart = 1
            End If
            MyTmpFile_P = frmChild.lblTempF.Text
            MyPaletteP = frmChild.lblPalette.Text

            txtTStart.Text = ScanStrart
            ' The default page width is however many traces the main window currently shows.
            txtTPage.Text = ScansBscan
            Sp_Samples_val = CType(frmChild.lblSampl.Text, Int16)
            DepP = CType(frmChild.lblDep.Text, Single)
            RullCoff = CType(frmChild.lblDepthCoff.Text, Single)

            Max_Y_val = CType(frmChild.lblMaxB_y.Text, Single)

            ScanEnd = Val(txtTStart.Text) + Val(txtTPage.Text)
            ScansPage = ScanEnd - ScanStrart

            ' The palette must be built before PrintDoc, because every page's bitmap takes
            ' MyPalettePX.
            DrawBMP_Paletter()
            PrintDoc()
        End If
    End Sub

    Private Sub PrintB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetSettingsPrinter()

    End Sub

    Public Sub CreatBscan_Array()

        Dim sing As Single
        Dim SizeF As Long
        Dim len_1 As Long
        Dim FF As Integer
        Dim xg, yg As Long

        ' An upper bound of count − 1 makes the buffer exactly ScansPage × (Sp_Samples + 4)
        ' singles, which is what FileGet reads.
        SizeF = ScansPage * (Sp_Samples + 4) - 1
        ReDim BscanArrayP(SizeF)

        ' On any error the cursor is restored and the file closed, and no bitmap is drawn for the
        ' page.
        On Error GoTo L0
        Me.Cursor = Cursors.WaitCursor

        ' FileGet positions are one-based bytes and each value is 4 bytes; for example, with 512
        ' samples trace 301 starts at 300 × 516 × 4 + 1 = 619201.
        TempFileStartP = (index - 1) * ((Sp_Samples + 4) * 4) + 1
        ' A first trace of zero or below would give a position before the file's start, so reading
        ' starts at the first byte instead.
        If (TempFileStartP) < 0 Then
            TempFileStartP = 1
        End If

        FF = FreeFile()
        FileOpen(FF, MyTmpFile_P, OpenMode.Binary, , OpenAccess.Default)
        FileGet(FF, BscanArrayP, TempFileStartP)
        FileClose(FF)
        SizeF = ScansPage * Sp_Samples

        ReDim ToBmpArrayP(SizeF)

        len_1 = 0
        For yg = 0 To ScansPage - 1
            For xg = 0 To Sp_Samples - 1
                ' Only the first Sp_Samples values of each record are used; the 4 values that end
                ' each record are skipped.
                SizeF = (yg * (Sp_Samples + 4)) + xg
                ' Maps −Max_Y_val..+Max_Y_val onto 0..254: −Max gives 0, 0 gives 127 and +Max
                ' gives 254; larger magnitudes are clamped to 0 or 255 below.
                Sing = CType(((BscanArrayP(SizeF) + Max_Y_val) / Max_Y_val * 127), Single)
                If (Sing > 255) Then
                    Sing = 255
                End If
                If (Sing < 0) Then
                    Sing = 0
                End If
                ToBmpArrayP(len_1) = Sing
                len_1 = len_1 + 1
            Next
        Next

        BeginDraw()
        Me.Cursor = Cursors.Default
        Exit Sub
L0:
        Me.Cursor = Cursors.Default
        FileClose(FF)

    End Sub
    Public Sub CreatBscan_Array_Cort()
        Dim sing As Single
        Dim Sizef As Long
        Dim len_1 As Long
        Dim FF As Integer
        Dim yg, xg As Long
        On Error GoTo L0

        Me.Cursor = Cursors.WaitCursor

        TempFileStartP = (index - 1) * (Sp_Samples + 4) * 4 + 1

        FF = FreeFile()
        FileOpen(FF, MyTmpFile_P, OpenMode.Binary, , OpenAccess.Default)
        ' Number of 4-byte values from the start position to the end of the file, so the read
        ' takes in all remaining traces.
        Dim size_l As Long = Fix((LOF(FF) - TempFileStartP) / 4)
        ReDim BscanArrayP(size_l)
        FileGet(FF, BscanArrayP, TempFileStartP)
        FileClose(FF)
        ReDim MarkerArray_lock(LastTraces)

        len_1 = 0
        ' Only the traces left in the file are converted, so the rest of ToBmpArrayP keeps its
        ' zero values.
        For yg = 0 To LastTraces - 1
            For xg = 0 To Sp_Samples - 1
                SizeF = (yg * ((Sp_Samples) + 4)) + xg
                ' Skips sample positions that fall outside the values actually read from the file
                ' near its end.
                If SizeF <= UBound(BscanArrayP) - 1 Then
                    Sing = ((BscanArrayP(SizeF) + Max_Y_val) / Max_Y_val * 127)
                    If (Sing > 255) Then
                        Sing = 255
                    End If
                    If (Sing < 0) Then
                        Sing = 0
                    End If

                    ToBmpArrayP(len_1) = Sing
                    len_1 = len_1 + 1
                End If

            Next
        Next

        BeginDraw_Cort()
        Me.Cursor = Cursors.Default
        Exit Sub
L0:
        Me.Cursor = Cursors.Default
        FileClose(FF)
    End Sub

    Public Sub BeginDraw()
        Dim BitMap As New Drawing.Bitmap(bmpWidth, bmpHeight)
        Dim grPaint As Graphics = Graphics.FromImage(BitMap)
        ' The byte array is copied to unmanaged memory because this Bitmap constructor draws its
        ' pixels from a pointer; GDI+ needs the stride (Sp_Samples here) to be a multiple of four.
        Dim unmanagedPointer As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(GetType(System.Byte)) * ToBmpArrayP.Length)
        ' Copy the array to unmanaged memory. 
        System.Runtime.InteropServices.Marshal.Copy(ToBmpArrayP, 0, unmanagedPointer, ToBmpArrayP.Length)
        ' Create the new bitmap object. Give it a reference to the  
        ' unmanaged memory.       

        MyBitmap = New Bitmap(width_b, height_b, width_b, format_Pix, unmanagedPointer)
        MyBitmap.Palette = MyPalettePX
        ' The buffer has one row per trace; this turn-and-mirror makes each trace a column, with
        ' sample depth increasing downward and later traces to the right.
        MyBitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
        img2 = MyBitmap
        ' Drawing the indexed image onto the plain bitmap turns the palette colours into ordinary
        ' pixels; the −2 offset moves it up two rows.
        grPaint.DrawImage(img2, 0, -2)
        picImage.Image = BitMap
        Dim x, y As Short
        y = 0
        x = 0
        PictureBox1.Image = BitMap
        PictureBox1.Refresh()


        ' GetTempFileName creates an empty file; it is moved under the same name into the GPR_temp
        ' folder, and the page image is then saved over it.
        strFilePath = My.Computer.FileSystem.GetTempFileName
        Dim strFName As String = My.Computer.FileSystem.GetName(strFilePath)
        Dim strFullPat As String = GPR_temp & "\" & strFName
        System.IO.File.Move(strFilePath, strFullPat)
        strFilePath = strFullPat

        picImage.Image.Save(strFilePath)
        '       FreeHGlobal  

        Runtime.InteropServices.Marshal.FreeHGlobal(unmanagedPointer)
        GC.Collect()
    End Sub
    Private Sub BeginDraw_Cort()

        ' The image width is one less than the traces left, and that row count is used to
        ' interpret the unmanaged buffer as well.
        CortWidth = LastTraces - 1
        Dim BitMap As New Drawing.Bitmap(CortWidth, (bmpHeight))
        Dim grPaint As Graphics = Graphics.FromImage(BitMap)
        Dim unmanagedPointer As IntPtr

        unmanagedPointer = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(GetType(System.Byte)) * ToBmpArrayP.Length)
        ' Copy the array to unmanaged memory. 
        System.Runtime.InteropServices.Marshal.Copy(ToBmpArrayP, 0, unmanagedPointer, ToBmpArrayP.Length)
        ' Create the new bitmap object. Give it a reference to the  
        ' unmanaged memory.       

        MyBitmap = New Bitmap(width_b, CortWidth, width_b, format_Pix, unmanagedPointer)
        MyBitmap.Palette = MyPalettePX
        MyBitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
        img2 = MyBitmap
        grPaint.DrawImage(img2, 0, -2)
        picImage.Image = BitMap
        strFilePath = My.Computer.FileSystem.GetTempFileName
        Dim strFName As String = My.Computer.FileSystem.GetName(strFilePath)
        Dim strFullPat As String = GPR_temp & "\" & strFName
        System.IO.File.Move(strFilePath, strFullPat)
        strFilePath = strFullPat

        picImage.Image.Save(strFilePath)
        PictureBox1.Image = BitMap
        PictureBox1.Refresh()
        '       FreeHGlobal  

        Runtime.InteropServices.Marshal.FreeHGlobal(unmanagedPointer)
        GC.Collect()

    End Sub

    Public Sub DrawBMP_Paletter()
        Dim z, r, b, g, t_access As Integer
        Dim newbmp As Bitmap
        Dim newpal As ColorPalette
        Dim r_ch As Byte

        Dim Vref_len As Int16 = 25
        Dim r_1, g_1 As Int16
        g_1 = 0

        r_1 = 0
        t_access = FreeFile()

        FileOpen(t_access, MyPaletteP, OpenMode.Binary, , OpenAccess.Default)

        For r_1 = Vref_len To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            R_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        g_1 = 0
        For r_1 = Vref_len + 1 To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            G_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        g_1 = 0
        For r_1 = Vref_len + 2 To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            B_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        FileClose(t_access)


        ' A ColorPalette cannot be created on its own, so one is taken from a throwaway 1×1
        ' indexed bitmap and edited.
        newbmp = New Bitmap(1, 1, formatPal)
        newpal = newbmp.Palette
        newbmp.Dispose()
        ' Only entries 0 to 254 are set here; entry 255 keeps the new bitmap's default, and only
        ' values clamped at 255 use it.
        For z = 0 To 254
            r = R_ArrayP(z)
            g = G_ArrayP(z)
            b = B_ArrayP(z)
            newpal.Entries(z) = Color.FromArgb(255, r, g, b)
        Next z
        MyPalettePX = newpal

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any error raised while checking the settings is discarded and nothing is printed.
        On Error GoTo L0
        StartPrinting()
        Exit Sub
L0:
    End Sub

    Private Sub document_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles SampleDoc.BeginPrint
        PageNumber = 0
    End Sub
    Public Sub PrintDoc()
        StartPrinting()
        ' Settings that StartPrinting refused are not printed.
        If Not PrinterSettingsOK Then Exit Sub
        ' document_BeginPrint handles SampleDoc rather than docToPrint, so page counting for
        ' docToPrint is reset here.
        PageNumber = 0

        If PagePrint > 1 Then
            pb.Minimum = 0
            pb.Maximum = PagePrint
            pb.Value = 0
            pb.Visible = True
        End If

        Dim Choice As DialogResult

        PrintDialog1.Document = docToPrint

        Choice = PrintDialog1.ShowDialog()

        PaperSett = New Drawing.Printing.PageSettings()

        If Choice = Windows.Forms.DialogResult.OK Then

            Me.Cursor = Cursors.WaitCursor
            ' Landscape is set after the dialog closes, so it applies whatever printer the user
            ' picked.
            docToPrint.DefaultPageSettings.Landscape = True
            btnPrint.Enabled = False

            ' Runs synchronously: PrintPage fires once per page until HasMorePages is false, and
            ' only then is the form closed.
            docToPrint.Print()
            Me.Cursor = Cursors.Default
            btnPrint.Enabled = True


            Me.Close()
        Else
            Exit Sub
        End If

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        PrintDoc()
    End Sub
    Private Sub DrawWiggl_Paletter()
        Dim z, r, b, g, t_access As Integer
        Dim newbmp As Bitmap
        Dim newpal As ColorPalette
        Dim r_ch As Byte

        Dim Vref_len As Int16 = 25
        Dim r_1, g_1 As Int16
        g_1 = 0

        r_1 = 0
        t_access = FreeFile()

        FileOpen(t_access, WpalPath, OpenMode.Binary, , OpenAccess.Default)

        For r_1 = Vref_len To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            R_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        g_1 = 0
        For r_1 = Vref_len + 1 To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            G_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        g_1 = 0
        For r_1 = Vref_len + 2 To LOF(t_access) - 4 Step 4
            FileGet(t_access, r_ch, r_1)
            B_ArrayP(g_1) = r_ch
            g_1 = g_1 + 1
        Next
        FileClose(t_access)

        newbmp = New Bitmap(1, 1, formatPal)
        newpal = newbmp.Palette
        newbmp.Dispose()
        ' Unlike the page palette, all 256 entries are filled here.
        For z = 0 To 255
            r = R_ArrayP(z)
            g = G_ArrayP(z)
            b = B_ArrayP(z)
            newpal.Entries(z) = Color.FromArgb(255, r, g, b)
        Next z
        MyPaletteWiggle = newpal

    End Sub

    Private Sub txtTPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTPage.TextChanged

    End Sub
    ''' <summary>
    ''' Renders page PageNumber: ScansPage traces from the start trace (one page further on for each
    ''' page), drawn by CreateImage into picImage in the window's palette, with the file name
    ''' (TextBox3) above and the footer line (TextBox4) below, until PagePrint pages are done.
    ''' </summary>
    Private Sub document_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Each page begins one page width further on; for example, with start 1 and 300 per page,
        ' the third page (PageNumber 2) begins at trace 601.
        index = ScanStrart + PageNumber * ScansPage
        LastTraces = Sp_Amount - index
        bmpHeight = Sp_Samples
        picImage.Image = Nothing
        CreateImage()
        ' The page is put together as one picture: Mono's printing scales text and images apart.
        Dim area As Rectangle = e.MarginBounds
        Using page As New Bitmap(area.Width, area.Height), g As Graphics = Graphics.FromImage(page), font As New Font("Arial", 10)
            ' Two font heights are kept for the title at the top and two for the footer at the
            ' bottom; the image is stretched over the whole width between them.
            Dim top As Integer = 2 * font.Height
            Dim bottom As Integer = area.Height - 2 * font.Height
            g.Clear(Color.White)
            g.DrawString(TextBox3.Text, font, Brushes.Black, 0, 0)
            If picImage.Image IsNot Nothing Then g.DrawImage(picImage.Image, New Rectangle(0, top, area.Width, bottom - top))
            g.DrawString(TextBox4.Text, font, Brushes.Black, 0, bottom + font.Height \ 2)
            e.Graphics.DrawImage(page, area)
        End Using
        PageNumber = PageNumber + 1
        PageNr = PageNumber
        ' Printing ends once PagePrint pages are done; StartPrinting has already turned down
        ' settings that give too few traces.
        e.HasMorePages = PageNumber < PagePrint
    End Sub

    ''' <summary>
    ''' The wiggle preview, while DrawWiggle is set: the trace in WigglArray as a curve of the given
    ''' tension through its bend points, in the wiggle palette's line colour.
    ''' </summary>
    Private Sub picWigg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Nothing is drawn until the wiggle is switched on and data, a nonzero scale and at least
        ' two samples are present.
        If Not DrawWiggle Or WigglArray Is Nothing Or Max_Y_val = 0 Or Sp_Samples_val < 2 Then Exit Sub
        BendPoints.Clear()
        For s As Integer = 0 To Math.Min(Sp_Samples_val, WigglArray.Length) - 1
            ' Each sample's value sets x, and its position in the trace sets y: −Max_Y_val lies at
            ' the left edge, 0 at the centre and +Max_Y_val at the right edge.
            BendPoints.Add(New Point(CInt(picWigg.Width / 2 * (1 + WigglArray(s) / Max_Y_val)), CInt(s * picWigg.Height / Sp_Samples_val)))
        Next
        ' Entry 128 of the wiggle palette sets the line colour; black is used until that palette
        ' is loaded.
        Dim line As Color = If(MyPaletteWiggle Is Nothing, Color.Black, MyPaletteWiggle.Entries(128))
        Using pen As New Pen(line)
            ' A tension of 0 joins the points with straight segments; larger values round the
            ' curve.
            e.Graphics.DrawCurve(pen, BendPoints.ToArray(), tension)
        End Using
    End Sub

End Class
