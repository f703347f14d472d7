Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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

    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the fields around it.
    ''' </summary>
    Dim BendPointsLayer As List(Of Point)
    ''' <summary>
    ''' Inside this class PI means this constant rather than Math.PI. It matches Math.PI to about 15
    ''' significant digits.
    ''' </summary>
    Const PI As Double = 3.14159265358979
    Private BendPoints As List(Of Point)
    Private mPoints As List(Of Point)
    Private mPoints_vert As List(Of Point)
    Private mMouseLoc As Point
    Private mMouseLoc_vert As Point
    Private X_e As Single
    ''' <summary>
    ''' Short, unlike X_e. A value assigned here is rounded to a whole number, and anything outside
    ''' -32768..32767 raises OverflowException.
    ''' </summary>
    Private Y_e As Short
    Private Y_c As Single
    ' DECLARE THE GDI FUNCTIONS WE NEED

    Private Declare Function PeekMessage Lib "user32" Alias "PeekMessageA" (ByRef lpMsg As MSG, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer, ByVal wRemoveMsg As Integer) As Integer
    ''' <summary>
    ''' Passes a message fetched by PeekMessage or GetMessage on to its window procedure.
    ''' </summary>
    Private Declare Function DispatchMessage Lib "user32" Alias "DispatchMessageA" (ByRef lpMsg As MSG) As Integer
    ''' <summary>
    ''' Blocks until a message arrives. It returns 0 for WM_QUIT and -1 on error, so a loop that
    ''' runs while the result is nonzero must handle -1 separately.
    ''' </summary>
    Private Declare Function GetMessage Lib "user32" Alias "GetMessageA" (ByRef lpMsg As MSG, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer) As Integer
    ''' <summary>
    ''' The high word of the result lists the kinds of messages now in the queue, and the low word
    ''' those added since the last check. fuFlags takes the QS_ bits below.
    ''' </summary>
    Private Declare Function GetQueueStatus Lib "user32" (ByVal fuFlags As Integer) As Integer
    ''' <summary>
    ''' Returns zero on failure. A DC made here is freed with DeleteDC, not ReleaseDC.
    ''' </summary>
    Private Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, ByVal lpDeviceName As String, ByVal lpOutput As String, ByVal lpInitData As String) As Integer
    ''' <summary>
    ''' Every DC from CreateDC or CreateCompatibleDC must be released with DeleteDC, and every
    ''' bitmap from CreateCompatibleBitmap with DeleteObject. A bitmap still selected into a DC
    ''' should not be deleted, so the object that SelectObject returned is selected back first.
    ''' </summary>
    Private Declare Function CreateCompatibleDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    Private Declare Function CreateCompatibleBitmap Lib "GDI32" (ByVal hDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    ''' <summary>
    ''' Returns the object that was selected in the DC before, or zero on failure. That handle is
    ''' what puts the DC back in its first state before cleanup.
    ''' </summary>
    Private Declare Function SelectObject Lib "GDI32" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' Returns nonzero on success. Rop takes a raster-operation code such as SRCCOPY.
    ''' </summary>
    Private Declare Function BitBlt Lib "GDI32" (ByVal hDestDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal Rop As Integer) As Integer
    Private Declare Function DeleteObject Lib "GDI32" (ByVal hObj As Integer) As Integer
    Private Declare Function DeleteDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    Const MY_WM_QUIT As Short = &HA1
    ''' <summary>
    ''' Values for the wRemoveMsg argument of PeekMessage. PM_REMOVE takes the message off the
    ''' queue, and PM_NOREMOVE only looks at it.
    ''' </summary>
    Const PM_REMOVE As Short = &H1
    Const PM_NOREMOVE As Short = &H0
    ''' <summary>
    ''' Single-bit QS_ flags for GetQueueStatus, which may be combined with Or.
    ''' </summary>
    Const QS_MOUSEBUTTON As Short = &H4
    Const QS_MOUSEMOVE As Short = &H2
    Const QS_PAINT As Short = &H20
    Const QS_POSTMESSAGE As Short = &H8
    Const QS_TIMER As Short = &H10
    Const QS_HOTKEY As Short = &H80
    Const QS_KEY As Short = &H1
    Const QS_MOUSE As Boolean = (QS_MOUSEMOVE Or QS_MOUSEBUTTON)
    Const QS_INPUT As Boolean = (QS_MOUSE Or QS_KEY)
    Const QS_ALLEVENTS As Boolean = (QS_INPUT Or QS_POSTMESSAGE Or QS_TIMER Or QS_PAINT Or QS_HOTKEY)
    Const QS_SENDMESSAGE As Short = &H40
    Const QS_ALLINPUT As Boolean = (QS_SENDMESSAGE Or QS_PAINT Or QS_TIMER Or QS_POSTMESSAGE Or QS_MOUSEBUTTON Or QS_MOUSEMOVE Or QS_HOTKEY Or QS_KEY)

    Private ZenterPen As System.Drawing.Pen
    ''' <summary>
    ''' Long in Visual Basic is 64-bit and holds values up to about 9.2e18.
    ''' </summary>
    Private Bred_bmp As Long
    Private Height_bmp As Long
    Private FFile As Integer
    Private Max_Y_val As Single
    Private TempSize_val As Long
    ''' <summary>
    ''' In Visual Basic .NET the As clause applies to every name in the list, so all three are
    ''' String. The same holds for the other comma lists below.
    ''' </summary>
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
    Private ResArray() As Byte
    Private WorkArray() As Byte
    Private Index_Res As Long
    Private DA_size As Integer
    Private width_b As Integer
    Private height_b As Integer
    Private img1, img2 As Image
    Public IndDr As Long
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
    ''' <summary>
    ''' Short sample indices, so a zoom range cannot address a sample past 32767.
    ''' </summary>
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
    ''' Raster-operation code for BitBlt that copies the source pixels to the destination unchanged.
    ''' </summary>
    Const SRCCOPY As Integer = &HCC0020

    Private MovWigg As Boolean


    Private X_pos, Y_pos As Single
    Private CursorPalette As Color

    ''' <summary>
    ''' Single keeps about seven significant digits. Near 56 degrees the gap between representable
    ''' values is 2^-18, about 3.8e-6 degrees or 0.4 m of latitude. Between 128 and 256 degrees of
    ''' longitude it grows to 2^-16, about 1.5e-5 degrees.
    ''' </summary>
    Private latArrayLoc() As Single
    Private lotArrayLoc() As Single
    ''' <summary>
    ''' Double keeps projected metres far below a millimetre, unlike the Single fields North and
    ''' East.
    ''' </summary>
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
    ''' <summary>
    ''' A Single that holds a projected coordinate of several million metres is coarse. Between
    ''' 4,194,304 and 8,388,608 the step is 0.5 m, so a Double assigned here is rounded to the
    ''' nearest half metre.
    ''' </summary>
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

    Private Message As MSG


    Public Sub HS_Change()
    End Sub

    Public Sub CreatBscan_Array()
    End Sub

    Public Sub CreatBscan_Array_Cort()
    End Sub

    Public Sub EndFile()
    End Sub

    Public Sub ChangeView()
    End Sub

    Public Sub GetGlobalSettings()
    End Sub

    Public Sub AktivateMe()
    End Sub

    Public Sub RedrawPalBMP()
    End Sub

    Private Sub BeginDrawWiggl()
    End Sub

    Private Sub CalluppdateRuller()
    End Sub

    Private Sub InitializeComponent()
    End Sub

End Class
