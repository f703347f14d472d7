' Holds program-wide state as public module fields, so any code can read and write the same values
' without passing them around. Only ShowMarkers has an explicit starting value; the rest begin at
' zero, False, Nothing or an empty colour.
Imports System.Drawing
Module CleanFile
    Public BackgrV As Integer
    Public ShowMarkers As Boolean = False
    Public CreFile As String
    Public MaxUndoRedo As Short
    ''' <summary>
    ''' Declared without bounds, this and every other array field here stays Nothing until it is
    ''' ReDimmed or assigned, so indexing it earlier throws.
    ''' </summary>
    Public PathArray() As String
    Public UnRedIndex As Short
    Public BkgWin As Boolean
    Public FFTSIZE As Short
    Public PartFFT As Boolean
    ''' <summary>
    ''' These scan bounds are 64-bit Long, while the sample bounds below are Short, which tops out
    ''' at 32767.
    ''' </summary>
    Public Scan_Start As Long
    Public Scan_End As Long
    Public Samp_Start As Short
    Public Samp_End As Short
    Public ScansAmount_fft As Long
    Public UsfulDFT As Integer
    Public Data() As Single
    Public Imag() As Single
    Public FFT_BaseYp() As Single
    Public BaseYp() As Single
    Public MaxValFFT As Single
    Public PicPos As Long
    Public PicdB_value As Single
    Public MaxF As Single
    Public PicHz As Single
    Public ModeFFT As Short
    Public MindB_val As Single
    Public MaxdB_val As Single
    Public PlotRange As Integer
    Public StartPlot As Single
    Public Xlin As Boolean
    Public BaseXpArray() As Single
    Public dF As Single

    Public FFT_File As String
    Public FFT_scans As Long
    Public FastFFT As Short
    Public HP_filter As Single
    Public LP_filter As Single
    Public HP_to0 As Single
    Public HL_to0 As Single
    ''' <summary>
    ''' Each As clause types every name back to the previous As clause, so i_hp and i_lp are Single,
    ''' and Ia and Ib are Long.
    ''' </summary>
    Public i_hp, i_lp As Single, Ia, Ib As Long
    Public g_f As Single
    Public sinF_1, sinF_2 As Long
    Public HP_F As String
    Public LP_F As String
    Public GSamples As Integer
    Public GMaxB_Y As Long
    Public GTempFile As String
    Public Trase_Nr As Single
    Public SamArray() As Long
    Public RangeArray() As Single
    Public ScansBarray() As Short
    Public UGpsArray() As Short
    Public DCrop As Boolean
    Public DCut As Boolean
    Public SampStartZoom As Short
    Public SampEndZoom As Short
    Public TrInfo As Boolean
    Public ShPo As Boolean
    Public DlgIn As Boolean
    Public StCor As Short
    Public TiRange As Single
    Public DoCorrection As Boolean
    Public CorrectSampStart As Integer
    Public DoStaticCorrection As Boolean
    Public SelsectedZero As Single
    Public str_Text As String
    Public HederTextLen As Integer
    Public PadTr As Short
    Public SaveMarkers() As Long
    Public SMa As Short
    ''' <summary>
    ''' The single As clause makes all three colour components Integer.
    ''' </summary>
    Public useRed_M, useGreen_M, useBlue_M As Integer
    Public MarkC As Color
    Public MC As Short

End Module
