' Shows one opened profile file in its own child window: a colour picture of traces read from a
' temporary binary file, with rulers for trace position, time or depth, and amplitude. Load copies
' the shared global file settings into this window's labels, which then serve as the window's own
' store. ShowProfile reads those labels back into fields, sets the scroll range and draws the
' picture. Scrolling reaches DrawBscan through CreatBscan_Array, and DrawBscan hands finished ARGB
' pixels to ShowPicture. On activation, GetGlobalSettings copies the labels back into the globals
' so that other code works on this window's file, but only once Load has set Aktivate.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These labels hold per-window copies of header values, so each open window keeps its own file
    ''' settings apart from the globals.
    ''' </summary>
    Friend WithEvents lbluseRed_MGP As System.Windows.Forms.Label
    Friend WithEvents lbluseBlue_MGP As System.Windows.Forms.Label
    Friend WithEvents lbluseGreen_MGP As System.Windows.Forms.Label
    Friend WithEvents lblUpD As System.Windows.Forms.Label
    Friend WithEvents lblShowFed As System.Windows.Forms.Label
    Friend WithEvents lblSma As System.Windows.Forms.Label
    Friend WithEvents lblUn_dp As System.Windows.Forms.Label
    Friend WithEvents lblHyp As System.Windows.Forms.Label
    Friend WithEvents lblMMM As System.Windows.Forms.Label
    Friend WithEvents lblGPSAm As System.Windows.Forms.Label
    Friend WithEvents lblMetrMark As System.Windows.Forms.Label
    Friend WithEvents lblUgps As System.Windows.Forms.Label
    ''' <summary>
    ''' The labels and lists are filled by Load and ChangeView and read back by GetGlobalSettings,
    ''' so a value that must survive switching windows has to pass through one of them.
    ''' </summary>
    Friend WithEvents lstMarkers As System.Windows.Forms.ListBox
    Friend WithEvents lblFirstM As System.Windows.Forms.Label
    Friend WithEvents lblLastM As System.Windows.Forms.Label
    Friend WithEvents lblEndLon As System.Windows.Forms.Label
    Friend WithEvents lblEndLat As System.Windows.Forms.Label
    Friend WithEvents lblStLon As System.Windows.Forms.Label
    Friend WithEvents lblStLat As System.Windows.Forms.Label
    Friend WithEvents lstPathName As System.Windows.Forms.ListBox
    Friend WithEvents lblPathName As System.Windows.Forms.Label
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox

    Dim BendPointsLayer As List(Of Point)
    Const PI As Double = 3.14159265358979
    Private BendPoints As List(Of Point)
    Private mPoints As List(Of Point)
    Private mPoints_vert As List(Of Point)
    Private mMouseLoc As Point
    Private mMouseLoc_vert As Point
    ''' <summary>
    ''' Y_e is a Short while its neighbours are Single, so any value stored in it must fit the
    ''' 16-bit range.
    ''' </summary>
    Private X_e As Single
    Private Y_e As Short
    Private Y_c As Single
    ' DECLARE THE GDI FUNCTIONS WE NEED

    Private Declare Function PeekMessage Lib "user32" Alias "PeekMessageA" (ByRef lpMsg As MSG, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer, ByVal wRemoveMsg As Integer) As Integer
    ''' <summary>
    ''' These API declarations pass handles and flags as 32-bit Integers; the constants below are
    ''' the flag values they take.
    ''' </summary>
    Private Declare Function DispatchMessage Lib "user32" Alias "DispatchMessageA" (ByRef lpMsg As MSG) As Integer
    Private Declare Function GetMessage Lib "user32" Alias "GetMessageA" (ByRef lpMsg As MSG, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer) As Integer
    Private Declare Function GetQueueStatus Lib "user32" (ByVal fuFlags As Integer) As Integer
    Private Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, ByVal lpDeviceName As String, ByVal lpOutput As String, ByVal lpInitData As String) As Integer
    Private Declare Function CreateCompatibleDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    Private Declare Function CreateCompatibleBitmap Lib "GDI32" (ByVal hDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Private Declare Function SelectObject Lib "GDI32" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer
    Private Declare Function BitBlt Lib "GDI32" (ByVal hDestDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal Rop As Integer) As Integer
    Private Declare Function DeleteObject Lib "GDI32" (ByVal hObj As Integer) As Integer
    Private Declare Function DeleteDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' PM_REMOVE and PM_NOREMOVE choose whether PeekMessage takes a message off the queue. The QS_
    ''' values are GetQueueStatus flags, and the combined ones are bitwise Or of the single bits.
    ''' </summary>
    Const MY_WM_QUIT As Short = &HA1
    Const PM_REMOVE As Short = &H1
    Const PM_NOREMOVE As Short = &H0
    Const QS_MOUSEBUTTON As Short = &H4
    Const QS_MOUSEMOVE As Short = &H2
    Const QS_PAINT As Short = &H20
    Const QS_POSTMESSAGE As Short = &H8
    Const QS_TIMER As Short = &H10
    Const QS_HOTKEY As Short = &H80
    Const QS_KEY As Short = &H1
    Const QS_MOUSE As Short = (QS_MOUSEMOVE Or QS_MOUSEBUTTON)
    Const QS_INPUT As Short = (QS_MOUSE Or QS_KEY)
    Const QS_ALLEVENTS As Short = (QS_INPUT Or QS_POSTMESSAGE Or QS_TIMER Or QS_PAINT Or QS_HOTKEY)
    Const QS_SENDMESSAGE As Short = &H40
    ''' <summary>
    ''' QS_ALLINPUT is QS_ALLEVENTS plus QS_SENDMESSAGE.
    ''' </summary>
    Const QS_ALLINPUT As Short = (QS_SENDMESSAGE Or QS_PAINT Or QS_TIMER Or QS_POSTMESSAGE Or QS_MOUSEBUTTON Or QS_MOUSEMOVE Or QS_HOTKEY Or QS_KEY)

    Private ZenterPen As System.Drawing.Pen
    Private Bred_bmp As Long
    Private Height_bmp As Long
    Private FFile As Integer
    Private Max_Y_val As Single
    Private TempSize_val As Long
    Private OpenFileName_val, MyTmpFile_val, PalName_val As String
    Private Sp_Size_val As Long
    Private Sp_SamplesLoc As Long
    Private Sp_bits_val As Short
    Private Sp_Amount_val As Long
    Private min_y_val As Single
    Private Time_Range_val As Single
    Private x_step, y_step, tension As Single
    Private AW, AH, OS As Single
    Private format_Pix As PixelFormat
    Private fs As IO.FileStream
    Private DConst_val As Single
    Private bmpWidth As Int32
    Private bmpHeight As Int32
    Private bmpWidth_Fast As Int32
    Private height_b_Fast As Int32
    Private Siz As Long
    ''' <summary>
    ''' ResArray and WorkArray are declared without bounds and stay Nothing until some code ReDims
    ''' them.
    ''' </summary>
    Private ResArray() As Byte
    Private WorkArray() As Byte
    Private Index_Res As Long
    Private DA_size As Integer
    ''' <summary>
    ''' width_b and height_b give the size of the next picture and must be set before ShowPicture
    ''' runs, because it reads them rather than the length of the pixel array.
    ''' </summary>
    Private width_b As Integer
    Private height_b As Integer
    Private img1, img2 As Image
    Public IndDr As Long
    ''' <summary>
    ''' MyBitmap is the picture currently shown in picWattefall; ShowPicture replaces it and
    ''' disposes the one it replaces.
    ''' </summary>
    Dim MyBitmap As Bitmap
    'Wigg
    Private Redraw As Boolean
    Private R_Array() As Byte
    Private G_Array() As Byte
    Private B_Array() As Byte
    Private CortWidth As Short
    Private Samp4 As Integer

    Private RulTop As Single
    Private WigStep As Short
    Private PW, PH As Short

    Private x_step_wigg As Single
    Private y_step_wigg As Single

    'Ruller
    Private AmountSteps_Depth As Long
    Private RangeStep_Depth As Single
    Private mainFont As Font

    Private AmountSteps_Time As Long
    Private VertRulHeith As Short
    Private RangeStep_Time As Single

    Private AmountSteps_Left As Long
    Private KofG_left As Single
    Private RangeStep_Left As Single
    Private LeftRulL As Single
    Private MinorStep_Left As Single
    Private textStyle_Left As System.Drawing.FontStyle
    Private textFormat_Left As System.Drawing.StringFormat
    Private textArea_left As System.Drawing.Rectangle


    Private AmountSteps_Right As Long
    Private KofG_Right As Single
    Private RangeStep_Right As Single
    Private MinorStep_R As Single

    Private textStyle_R As System.Drawing.FontStyle
    Private textArea_R As System.Drawing.Rectangle
    Private textFormat_R As System.Drawing.StringFormat


    Private textStyle As System.Drawing.FontStyle
    Private textFormat As System.Drawing.StringFormat
    Private textArea As System.Drawing.Rectangle

    Private GW As Short
    Private StepXg As Single
    Private MinStepG As Single
    Private ScansBscan_10 As Single

    Private Xpoint, Ypoint As Single


    Private formatPal As PixelFormat
    Private PalBitmap1 As Bitmap
    Private hGlob As IntPtr ' the unmanaged pixels behind PalBitmap1, allocated once by GorBMP

    Private R_ArrayP() As Byte
    Private G_ArrayP() As Byte
    Private B_ArrayP() As Byte

    Private MyPalette As ColorPalette
    Private MyPaletteWiggle As ColorPalette
    Private Bred_bmpP As Long
    Private Height_bmpP As Long
    Private NyArray() As Byte

    'Vertical Pal
    Private PalBitmapV As Bitmap
    Private R_ArrayV() As Byte
    Private G_ArrayV() As Byte
    Private B_ArrayV() As Byte
    Private MyPaletteV As ColorPalette
    Private Bred_bmpV As Long
    Private Height_bmpV As Long
    Private NyArrayV() As Byte

    'Ascan
    Private Bsc_left As Short
    Private Bsc_top As Short
    Private Bsc_Height As Short
    Private Bsc_Width As Short

    Private X_right As Single
    Private Y_bottom As Single

    ''' <summary>
    ''' BscanArrayLoc holds the raw Single records of the current view, Sp_SamplesLoc + 4 values per
    ''' trace, read straight from the temp file.
    ''' </summary>
    Private Ascan_Array() As Single
    Private Dont_draw As Boolean

    Private Incvert_To_Ascan As Color

    'Wigg
    Private NewWiggArray() As Single
    Private useRed_W_l_val As Integer
    Private useGreen_W_l_val As Integer
    Private useBlue_W_l_val As Integer

    Private useRed_W_b_val As Integer
    Private useGreen_W_b_val As Integer
    Private useBlue_W_b_val As Integer

    Private SelColor_W_b_val As Color
    Private SelColor_W_l_val As Color

    Private W_A_val As Short
    Private W_Spn_val As Short
    Private W_Sck_val As Short
    Private W_Skp_val As Short
    Private W_Ch_val As Short
    Private AmWig_val As Short

    Private DontRedraw_w As Boolean
    Private BigWiggleArray() As Single
    Private ArWD() As Single
    Private WiggleMoveFram As Boolean

    Private MarkersX() As Long

    Private Xpos As Single
    Private Ypos As Single
    Private ButtonPr As Boolean
    Private SelColorCur As Color
    Private SP_MarkerAm_val As Short
    Private SelectionArea As RubberBand

    Private PL, PT As Single
    Private DrawW, DrawH As Single

    Private StartDrawX, StartDrawY As Single

    Private StartD As Single

    'Zoom
    Private StartTimeZoom, EndTimeZoom, koff_Zoom As Single
    Private Start_samp, End_samp As Short

    Private DepthCoff As Single

    Private FileMarkersArray() As Long
    Private WigglArray() As Single


    Private PreMarkerArray() As Long

    Private StrMarker As String

    Private SaveMarkersNu() As Long
    Private WiggleValue As Long
    Private ProVal As Single

    Private SizeS As Long

    Private ScansWigg_10 As Integer
    Private RedPart, GreenPart, BluePart As Integer

    ''' <summary>
    ''' SRCCOPY is the BitBlt raster operation that copies source pixels unchanged.
    ''' </summary>
    Const SRCCOPY As Integer = &HCC0020

    Private MovWigg As Boolean


    Private X_pos, Y_pos As Single
    Private CursorPalette As Color

    Private latArrayLoc() As Single
    Private lotArrayLoc() As Single
    Private EastArrayLoc() As Double
    Private NorthArrayLoc() As Double
    Private GPSMarkerloc() As Short
    Private MarkStep As Single
    Private BscanArrayLoc() As Single
    Private GGV As Single
    Private SelectedSamp As Integer
    Private SelectedSampNr As Integer
    Private SampShow As Integer
    Private SelectedAmpVal As Single
    Private AmpVal As Integer
    Private PicValEnd As Single
    Private PicValStart As Single
    Private DCLoc As Single
    Private MarkerArray_lock() As Short
    Private LocM() As Short

    Private UpD_loc As Short
    Private Lat As Single
    Private Lon As Single
    Private North As Single
    Private East As Single
    Private ArcB As Double
    Private ArcB_res As Double


    Private useRed_MGP_loc As Integer
    Private useGreen_MGP_loc As Integer
    Private useBlue_MGP_loc As Integer

    Private SelColor_MGP_loc As Color
    Private SP_ScansMeter_loc As Single
    Private TimeRangeLoc As Single
    Private Sp_AmountLoc As Long
    Private ScansBscanLoc As Long
    Private TempFileStartLoc As Long
    Private SmarLoc As Short
    Private NgrLoc As Short
    Private LSetLoc As Short
    Private RSetLoc As Short
    Private Un_dpLoc As Short

    Private LabelsArray() As System.Windows.Forms.Label

    ''' <summary>
    ''' Message is a buffer for the message functions declared above.
    ''' </summary>
    Private Message As MSG


#Region "Profile view"
    ''' <summary>
    ''' Runs inside Show, before the next file of a multi-file open is read: the reader's values
    ''' become this window's own (GetGlobalSettings copies them back), then the first view is drawn.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each global goes into a label by implicit conversion to text. Later readers convert it
        ' back, so a label must keep text that parses as the original type.
        lblTempF.Text = MyTmpFile
        lblTsize.Text = FileLen(MyTmpFile)
        lblOpenFile.Text = OpenFileName
        lblNoPath.Text = My.Computer.FileSystem.GetName(OpenFileName)
        lblIsFile.Text = OExt_nu
        lblSampl.Text = Sp_Samples
        lblAmScans.Text = Sp_Amount
        lblRange.Text = Time_Range
        lblMaxB_y.Text = MaxB_y
        lblmin_y.Text = min_y
        lblBits.Text = Sp_bits
        lblTempSize.Text = Sp_Size
        lblDconst.Text = DConst
        lblScMet.Text = SP_ScansMeter
        lblScanSec.Text = SP_ScansSecond
        lblPos.Text = Sp_Pos
        lblSampRate.Text = Sp_SampleRate
        lblStack.Text = Stacking
        lblHPFR.Text = HP_fr
        lblLPFR.Text = LP_fr
        lblChan.Text = Sp_Ch_N
        lblMarkerAm.Text = SP_MarkerAm
        lblBackGr.Text = SPBackGr
        lblSystem.Text = SP_System
        lblSystemU.Text = VelrorenFiles.SystemU
        lblGPs.Text = SP_GPS
        lbldistans.Text = SP_dist
        lblGStart.Text = VelrorenFiles.StGain_info
        lblGEnd.Text = VelrorenFiles.EndGain_info
        lblAmountP.Text = GSII.RangeGainIndex
        If GSII.RGArray IsNot Nothing Then
            ' The gain list is 1-based, and Math.Min stops the loop at the array's last entry even
            ' when RangeGainIndex claims more. For example, RangeGainIndex 5 with UBound 3 adds
            ' entries 1 to 3.
            For MaxB As Integer = 1 To Math.Min(GSII.RangeGainIndex, UBound(GSII.RGArray))
                lstGain.Items.Add(GSII.RGArray(MaxB))
            Next
        End If
        lblMetrMark.Text = GSII.MetrMark
        ' lblMMM shows the reciprocal, so MetrMark 4 gives 0.25. With MetrMark 0 the label is left
        ' as it is, which avoids a division by zero.
        If GSII.MetrMark <> 0 Then lblMMM.Text = 1 / GSII.MetrMark
        lblYear.Text = YearM : lblMonth.Text = MonthM : lblDay.Text = DayM
        lblHour.Text = HourM : lblMin.Text = MinM : lblSec.Text = SekM
        txtText.Text = MDIParent1.TextBox1.Text
        lblPalette.Text = PalName
        lblTrN.Text = TrN
        lblW_a.Text = W_A : lblW_Spn.Text = W_Spn : lblW_ch.Text = W_Ch
        lblSma.Text = CleanFile.SMa

        ' The colour bar uses an 8-bit indexed format with a 256-entry palette. The 256 by 50 size
        ' is set here, before ChangeView reaches GorBMP through ShowProfile and RedrawPalBMP.
        formatPal = PixelFormat.Format8bppIndexed
        format_Pix = formatPal
        Bred_bmp = 256
        Height_bmp = 50
        ' ReDim with an upper bound of 256 gives 257 elements, 0 to 256, so every index a byte can
        ' take is valid.
        ReDim R_Array(256), G_Array(256), B_Array(256), R_ArrayP(256), G_ArrayP(256), B_ArrayP(256)
        mPoints = New List(Of Point)
        mPoints_vert = New List(Of Point)
        mainFont = New Font("Arial", 7)
        SelColorCur = Color.Black
        ' ChangeView draws the first view; GetMarkersNoW runs only after that.
        ChangeView()
        GetMarkersNoW()
        ' Aktivate is set last. An Activated event raised while the reader still owns the globals
        ' therefore returns early in AktivateMe.
        PublicSettings.SelectedFormTag = Me
        PublicSettings.Aktivate = True
    End Sub

    ''' <summary>
    ''' The window's labels into its fields, the scroll range, palette, picture and rulers: what
    ''' Load and ChangeView share.
    ''' </summary>
    Private Sub ShowProfile()
        UppdateLocalSettings()
        ' These assignments convert label text to numbers implicitly, so a label holding
        ' non-numeric text throws here.
        Max_Y_val = lblMaxB_y.Text
        MyTmpFile_val = lblTempF.Text
        LSetLoc = lblLST.Text
        RSetLoc = lblRST.Text
        Un_dpLoc = lblUn_dp.Text
        ' HS.Value is the first trace shown; the last full view starts at Maximum.
        HS.Minimum = 0
        ' Example: 1000 traces with 200 shown per view gives Maximum 800, so the last full view
        ' starts at trace 800. A file shorter than one view gives 0.
        HS.Maximum = Math.Max(0, Records() - ScansBscanLoc)
        HS.Value = 0
        ' The palette is loaded before drawing, because DrawBscan exits while MyPalette is
        ' Nothing.
        RedrawPalBMP()
        ' The resize handlers are called directly, with this form as sender, before the picture is
        ' drawn.
        picWattefall_Resize(Me, EventArgs.Empty)
        MainForm_Resize(Me, EventArgs.Empty)
        ' A lblWigg value of "1" selects the wiggle display; any other value draws the colour
        ' picture.
        If lblWigg.Text = "1" Then
            ApplyWiggSettings()
            UppdateWiggle()
        Else
            CreatBscan_Array()
        End If
        ' The rulers are updated after the picture, so they read the time range and depth values
        ' of the view just drawn.
        CalluppdateRuller()
    End Sub

    ''' <summary>Traces in the temp file, as many as lblAmScans says.</summary>
    Private Function Records() As Long
        ' Each record is Sp_SamplesLoc samples plus 4 extra Singles, 4 bytes each. With 512
        ' samples a record takes 516 * 4 = 2064 bytes, so a 2,064,000-byte file gives 1000 traces.
        ' Integer division drops any partial record at the end.
        Return CLng(lblTsize.Text) \ ((Sp_SamplesLoc + 4) * 4)
    End Function

    Public Sub HS_Change()
        ' HS_Change is public so that other code can redraw the current view without a scroll
        ' event.
        CreatBscan_Array()
    End Sub

    Private Sub HS_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HS.Scroll
        HS_Change()
    End Sub

    ''' <summary>
    ''' Draws the view of ScansBscanLoc traces from HS.Value, or the short tail when fewer remain.
    ''' </summary>
    Public Sub CreatBscan_Array()
        ' Example: 1000 traces, 200 per view and HS.Value 850 leave only 150, so the tail is
        ' drawn; at HS.Value 800 exactly 200 remain and a full view is drawn.
        If Records() - HS.Value < ScansBscanLoc Then
            CreatBscan_Array_Cort()
        Else
            DrawBscan(ScansBscanLoc)
        End If
    End Sub

    ''' <summary>The tail: the traces left after HS.Value, at the scale of a full view.</summary>
    Public Sub CreatBscan_Array_Cort()
        ' Math.Max keeps the count at 0 when HS.Value lies past the last trace, and DrawBscan then
        ' shows only the background.
        DrawBscan(Math.Max(0, Records() - HS.Value))
    End Sub

    ''' <summary>
    ''' Traces run left to right and samples top to bottom; an amplitude v takes the palette entry
    ''' (v + Max_Y_val) / Max_Y_val * 127, clamped to 0..255, as PrintNu maps it.
    ''' </summary>
    Private Sub DrawBscan(ByVal traces As Long)
        ' Or evaluates every test. Nothing is drawn without a palette, a view width or samples.
        If MyPalette Is Nothing Or ScansBscanLoc < 1 Or Sp_SamplesLoc < 1 Then Exit Sub
        Dim rec As Long = Sp_SamplesLoc + 4
        Dim FF As Integer = FreeFile()
        ' Math.Max keeps at least one element, so zero traces still gives a valid array; the read
        ' is skipped in that case.
        ReDim BscanArrayLoc(Math.Max(traces * rec - 1, 0))
        FileOpen(FF, MyTmpFile_val, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        ' FileGet positions are 1-based byte offsets, hence the + 1. Trace HS.Value starts
        ' HS.Value * rec * 4 bytes in; with rec 516 and HS.Value 800 that is byte 1,651,201.
        If traces > 0 Then FileGet(FF, BscanArrayLoc, HS.Value * rec * 4 + 1)
        FileClose(FF)

        ' The 256 palette entries are converted to ARGB once, rather than once per pixel.
        Dim colors(255) As Integer
        For i As Integer = 0 To 255
            colors(i) = MyPalette.Entries(i).ToArgb()
        Next
        ' The width is always the full view, even for the tail. Fewer traces then fill only the
        ' left columns, and the rest keep the background colour set below, so the scale matches a
        ' full view.
        width_b = ScansBscanLoc
        height_b = Sp_SamplesLoc
        Dim pixels(width_b * height_b - 1) As Integer
        For i As Integer = 0 To pixels.Length - 1
            pixels(i) = SystemColors.Control.ToArgb()
        Next
        ' Only the first Sp_SamplesLoc values of each record are drawn; the 4 extra Singles at the
        ' end of each record are skipped by the rec stride.
        For xg As Integer = 0 To traces - 1
            For yg As Integer = 0 To height_b - 1
                ' With Max_Y_val 100, v = -100 gives 0, v = 0 gives 127, v = 100 gives 254, and v
                ' = 150 gives 317.5, which is clamped to 255. CInt rounds to the nearest even
                ' integer at .5.
                Dim sing As Single = (BscanArrayLoc(xg * rec + yg) + Max_Y_val) / Max_Y_val * 127
                ' Pixels are row-major: sample yg of trace xg lands at row yg, column xg.
                pixels(yg * width_b + xg) = colors(CInt(Math.Min(Math.Max(sing, 0), 255)))
            Next
        Next
        ShowPicture(pixels)
    End Sub

    ''' <summary>Puts width_b x height_b ARGB pixels into picWattefall and paints them at once.</summary>
    Private Sub ShowPicture(ByVal pixels() As Integer)
        ' A new 32-bit ARGB bitmap is made each time, so a change in width_b or height_b needs no
        ' resizing.
        MyBitmap = New Bitmap(width_b, height_b, PixelFormat.Format32bppArgb)
        Dim data As BitmapData = MyBitmap.LockBits(New Rectangle(0, 0, width_b, height_b), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        ' A single Marshal.Copy works because a 32bpp row is exactly width_b * 4 bytes, so the
        ' packed array matches the locked rows.
        Marshal.Copy(pixels, 0, data.Scan0, pixels.Length)
        MyBitmap.UnlockBits(data)
        ' The old image is disposed only after picWattefall holds the new one, so the box never
        ' shows a disposed image.
        img1 = picWattefall.Image
        picWattefall.Image = MyBitmap
        If img1 IsNot Nothing Then img1.Dispose()
        ' Refresh paints at once instead of waiting for the next paint message, so scrolling shows
        ' each view as it is drawn.
        picWattefall.Refresh()
    End Sub

    ''' <summary>
    ''' The wiggle picture left by UppdateWiggle: SizeS rows of Sp_SamplesLoc bytes in ToBmpArray,
    ''' each row one column of the picture, through the wiggle palette.
    ''' </summary>
    Private Sub BeginDrawWiggl()
        width_b = SizeS
        height_b = Sp_SamplesLoc
        Dim pixels(width_b * height_b - 1) As Integer
        For xg As Integer = 0 To width_b - 1
            For yg As Integer = 0 To height_b - 1
                ' ToBmpArray is column-major while pixels is row-major. With SizeS 3 and 4
                ' samples, byte 5 (column 1, sample 1) goes to pixel 1 * 3 + 1 = 4. Each byte
                ' indexes the wiggle palette directly, so MyPaletteWiggle must have an entry for
                ' every value used.
                pixels(yg * width_b + xg) = MyPaletteWiggle.Entries(PublicSettings.ToBmpArray(xg * height_b + yg)).ToArgb()
            Next
        Next
        ShowPicture(pixels)
    End Sub

    Public Sub EndFile()
        ' HS.Maximum equals Records - ScansBscanLoc, so this full view ends on the last trace.
        HS.Value = HS.Maximum
        CreatBscan_Array()
    End Sub

    ''' <summary>Takes the global view settings into this window and shows it anew (Load's too).</summary>
    Public Sub ChangeView()
        lblScansBscan.Text = ScansBscan
        ' Both labels take ScansBscan, so lblScansBscanGSkip starts equal to the view width.
        lblScansBscanGSkip.Text = ScansBscan
        lblWigg.Text = BscWigg
        lblAscan.Text = ShowAscan
        lblUn_dp.Text = Un_dp
        lblLST.Text = LSet
        lblRST.Text = RSet
        lblAmWig.Text = AmWig
        ' ShowProfile reads these labels straight back, so they must be set first.
        ShowProfile()
    End Sub

    ''' <summary>
    ''' This window's values back into the globals that File Info, Print and the savers read: the
    ''' reverse of Load.
    ''' </summary>
    Public Sub GetGlobalSettings()
        MyTmpFile = lblTempF.Text
        OpenFileName = lblOpenFile.Text
        FileName_noPath = lblNoPath.Text
        OExt_nu = lblIsFile.Text
        ' Exactly one flag is True for OExt_nu values 0 to 6; for example, 3 sets only
        ' IsSegy_File. Any other value leaves all seven False.
        IsGSF_File = (OExt_nu = 0)
        IsDzt_File = (OExt_nu = 1)
        IsMala_File = (OExt_nu = 2)
        IsSegy_File = (OExt_nu = 3)
        IsSeg2_File = (OExt_nu = 4)
        IsSensors_File = (OExt_nu = 5)
        IsIDS_File = (OExt_nu = 6)
        Sp_Samples = lblSampl.Text
        Sp_Amount = lblAmScans.Text
        Time_Range = lblRange.Text
        MaxB_y = lblMaxB_y.Text
        min_y = lblmin_y.Text
        Sp_bits = lblBits.Text
        Sp_Size = lblTempSize.Text
        ScansBscan = lblScansBscan.Text
        ScansBscanGSkip = lblScansBscanGSkip.Text
        BscWigg = lblWigg.Text
        ShowAscan = lblAscan.Text
        DConst = lblDconst.Text
        SP_ScansMeter = lblScMet.Text
        SP_ScansSecond = lblScanSec.Text
        Sp_Pos = lblPos.Text
        Sp_SampleRate = lblSampRate.Text
        Stacking = lblStack.Text
        HP_fr = lblHPFR.Text
        LP_fr = lblLPFR.Text
        Sp_Ch_N = lblChan.Text
        SP_MarkerAm = lblMarkerAm.Text
        SPBackGr = lblBackGr.Text
        SP_System = lblSystem.Text
        VelrorenFiles.SystemU = lblSystemU.Text
        SP_GPS = lblGPs.Text
        SP_dist = lbldistans.Text
        VelrorenFiles.StGain_info = lblGStart.Text
        VelrorenFiles.EndGain_info = lblGEnd.Text
        GSII.RangeGainIndex = lblAmountP.Text
        ' The array is 1-based with at least index 1, and list item MaxB - 1 fills entry MaxB,
        ' mirroring the loop in Load.
        ReDim GSII.RGArray(Math.Max(GSII.RangeGainIndex, 1))
        For MaxB As Integer = 1 To lstGain.Items.Count
            GSII.RGArray(MaxB) = lstGain.Items(MaxB - 1)
        Next
        GSII.MetrMark = lblMetrMark.Text
        YearM = lblYear.Text : MonthM = lblMonth.Text : DayM = lblDay.Text
        HourM = lblHour.Text : MinM = lblMin.Text : SekM = lblSec.Text
        MDIParent1.TextBox1.Text = txtText.Text
        PalName = lblPalette.Text
        TrN = lblTrN.Text
        Un_dp = lblUn_dp.Text
        Dep = lblDep.Text
    End Sub

    ''' <summary>
    ''' Makes this window's file the current one. While a file is being read (Aktivate False) the
    ''' globals belong to the reader and are left alone.
    ''' </summary>
    Public Sub AktivateMe() Handles MyBase.Activated
        ' Nothing happens while a file is being read, or before Load has filled lblTempF, so a
        ' half-built window cannot overwrite the globals.
        If Not PublicSettings.Aktivate Or lblTempF.Text = "" Then Exit Sub
        PublicSettings.SelectedFormTag = Me
        GetGlobalSettings()
        MDIParent1.SpAm.Text = "Amount of scans :" & Sp_Amount
        MDIParent1.MaAm.Text = "Amount of markers :" & SP_MarkerAm
        MDIParent1.FileNa.Text = lblNoPath.Text
        ' The globals are copied first, so the status bar and rulers show this window's file.
        UpdateRulers()
    End Sub

    ''' <summary>Closing frees the window's slot and its temp file.</summary>
    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The child count drops on every close, so each window must have been counted once when it
        ' was opened.
        PublicSettings.m_ChildFormNumber = PublicSettings.m_ChildFormNumber - 1
        ' The selection is cleared only if it points at this window; another window's selection is
        ' kept.
        If PublicSettings.SelectedFormTag Is Me Then PublicSettings.SelectedFormTag = Nothing
        Try
            ' A missing or locked temp file raises an error, which is ignored so that closing
            ' still completes.
            Kill(lblTempF.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the palette that PalName names (a palette change sets it) into MyPalette and the
    ''' colour bar, before the picture is drawn again.
    ''' </summary>
    Public Sub RedrawPalBMP()
        ' The label keeps the window's own palette name when PalName is empty, and takes the new
        ' name when PalName is set.
        If PalName <> "" Then lblPalette.Text = PalName
        ' GorBMP runs before DrawBMP_Paletter. The amplitude labels are then repainted over the
        ' new colour bar.
        GorBMP()
        DrawBMP_Paletter()
        Pal_Ruller.Invalidate()
    End Sub

    Private Sub CalluppdateRuller()
        ' The time range and depth are computed first, and lblDep takes Dep before the rulers
        ' repaint, because DrawVerticalRuler reads lblDep for the depth scale.
        CalculateTimeRange()
        CalculateDapthValue()
        lblDep.Text = Dep
        RecalculateDepth()
        UpdateRulers()
    End Sub

    ''' <summary>
    ''' Ten major steps across the picture, ten minor steps each: trace numbers from HS.Value, or
    ''' the distance of those traces when GSet is 0.
    ''' </summary>
    Private Sub G_Ruler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles G_Ruler.Paint
        If mainFont Is Nothing Then Exit Sub
        Dim ScMet As Single = CSng(lblScMet.Text)
        ' A value of zero scans per metre is replaced by 1, so distance labels then equal trace
        ' numbers instead of dividing by zero.
        If ScMet = 0 Then ScMet = 1
        For i As Integer = 0 To 100
            Dim x As Single = i * MinStepG
            ' There are 101 ticks MinStepG apart: length 10 every tenth, 7 every fifth, 4
            ' otherwise. Labels sit only at i = 0, 10, …, 100.
            e.Graphics.DrawLine(Pens.Black, x, 0, x, If(i Mod 10 = 0, 10, If(i Mod 5 = 0, 7, 4)))
            If i Mod 10 = 0 Then
                ' Example: HS.Value 800 and ScansBscan_10 of 20 label 800, 820, …, 1000. With GSet
                ' 0 and 50 scans per metre, they read 16, 16.4, …, 20.
                Dim trace As Single = HS.Value + (i \ 10) * ScansBscan_10
                Dim text As String = If(GSet = 0, Format(trace / ScMet, "0.##"), CStr(CLng(trace)))
                e.Graphics.DrawString(text, mainFont, Brushes.Black, x + 1, 10)
            End If
        Next
    End Sub

    Private Sub Ruler_Left_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Ruler_Left.Paint
        KofG_left = DrawVerticalRuler(e.Graphics, Ruler_Left, LSetLoc, True)
    End Sub

    Private Sub Ruler_Right_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Ruler_Right.Paint
        KofG_Right = DrawVerticalRuler(e.Graphics, Ruler_Right, RSetLoc, False)
    End Sub

    ''' <summary>
    ''' Time (setting 1: 0 to the time range in steps of RangeStep_Time) or depth (setting 0: 0 to
    ''' lblDep in steps of RangeStep_Depth) down the ruler, ticks on the side next to the picture.
    ''' Returns the pixels of one major step.
    ''' </summary>
    Private Function DrawVerticalRuler(ByVal g As Graphics, ByVal ruler As PictureBox, ByVal setting As Short, ByVal atLeft As Boolean) As Single
        If mainFont Is Nothing Then Return 0
        ' Setting 1 selects time; any other value selects the depth in lblDep, so lblDep must hold
        ' a number.
        Dim range As Single = If(setting = 1, Time_Range_val, CSng(lblDep.Text))
        Dim stepV As Single = If(setting = 1, RangeStep_Time, RangeStep_Depth)
        ' A zero, negative or NaN range or step fails range > 0, and an infinite range is caught
        ' too. The ruler then stays blank and 0 is returned to KofG.
        If Not (range > 0 And stepV > 0) Or Single.IsInfinity(range) Then Return 0
        ' Example: a 500-pixel ruler, range 50 and step 10 give 100 pixels per major step and a
        ' minor tick every 20. The loop runs i = 0 to 25, labelling 0, 10, …, 50.
        Dim pixels As Single = ruler.Height / range * stepV
        Dim edge As Single = If(atLeft, ruler.Width - 1, 0)
        Dim direction As Single = If(atLeft, -1, 1)
        For i As Integer = 0 To CInt(Math.Floor(range / stepV * 5))
            Dim y As Single = i * pixels / 5
            g.DrawLine(Pens.Black, edge, y, edge + direction * If(i Mod 5 = 0, 8, 4), y)
            If i Mod 5 = 0 Then
                Dim text As String = Format((i \ 5) * stepV, "0.##")
                ' On the left ruler the label is right-aligned 9 pixels left of the tick edge,
                ' using its measured width; on the right it starts at x = 9.
                Dim x As Single = If(atLeft, edge - 9 - g.MeasureString(text, mainFont).Width, 9)
                ' Labels are raised 6 pixels to centre them on the tick, and Math.Max keeps the
                ' top label from being clipped.
                g.DrawString(text, mainFont, Brushes.Black, x, Math.Max(y - 6, 0))
            End If
        Next
        Return pixels
    End Function

    ''' <summary>The amplitudes under the colour bar: -MaxB_y, 0 and +MaxB_y.</summary>
    Private Sub Pal_Ruller_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Pal_Ruller.Paint
        If mainFont Is Nothing Then Exit Sub
        For i As Integer = 0 To 2
            ' The three positions are the left edge, centre and right edge of picPal2, in
            ' Pal_Ruller coordinates. They match DrawBscan's mapping: -MaxB_y gives entry 0, 0
            ' gives 127, and +MaxB_y gives 254.
            Dim x As Single = picPal2.Left - Pal_Ruller.Left + i * (picPal2.Width - 1) / 2
            Dim text As String = CStr((i - 1) * CSng(lblMaxB_y.Text))
            e.Graphics.DrawLine(Pens.Black, x, 0, x, 4)
            ' Shifting by i / 2 of the text width aligns the left label at its tick, centres the
            ' middle one and right-aligns the last.
            e.Graphics.DrawString(text, mainFont, Brushes.Black, x - e.Graphics.MeasureString(text, mainFont).Width * i / 2, 5)
        Next
    End Sub
#End Region

End Class
