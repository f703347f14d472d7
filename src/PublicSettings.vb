' Holds the program-wide state as public module fields that forms and file readers share without
' passing arguments. A reader such as Read_gsf_Files fills the trace geometry fields (Start_byte,
' Sp_Size, Sp_Samples, Sp_Amount) and the header values, and its conversion step then reads them
' to write MyTmpFile. The import form's cancel button sets StopLoad, which that conversion loop
' polls, and NotCorrupted records whether the load finished. Because these are shared module
' fields, a value left by a previously opened file stays until the next reader overwrites it.
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.FileIO.FileSystem


Module PublicSettings

    Public TempFilesArray() As String
    Public TempFileIndex As Integer = 0
    Public TempFolderPath As String
    Public Protect As Short
    Public GPR_temp As String
    Public bmpWidth As Integer
    ''' <summary>
    ''' The initializer copies Sp_Samples once, when the module is initialized and before any file
    ''' has set it, so later changes to Sp_Samples do not update bmpHeight.
    ''' </summary>
    Public bmpHeight As Integer = Sp_Samples
    Public m_ChildFormNumber As Integer = 0
    Public OExt As Integer
    Public OExt_nu As Integer
    Public AmWig_val As Short
    Public DistPointInfo As Single
    Public LastPath As String
    Public LastOExt As Integer
    Public PFreqV As Single
    ''' <summary>
    ''' Path of the temp file that GSF_SP fills with converted Single traces; GSF_SP sets it to an
    ''' empty string when the conversion fails.
    ''' </summary>
    Public MyTmpFile As String
    Public FastAmountScans As Short = 45
    Public NormalMove As Short = 25
    Public TraseMDI As Single = 0
    ''' <summary>
    ''' An upper bound of 3 gives each of these recent-file arrays four slots, indices 0 to 3.
    ''' </summary>
    Public RecentFile(3) As String
    Public RecentFile_Path(3) As String
    Public Rs_Array(3) As Short
    Public ProV As Boolean = False
    Public OpeningFile As Boolean = False
    ''' <summary>
    ''' Set True by the import form's cancel button; the GSF conversion loop checks it once per
    ''' trace and leaves early when it is True.
    ''' </summary>
    Public StopLoad As Boolean
    ''' <summary>
    ''' Start_byte is the 1-based file position of the first trace record; Read_gsf_Files sets it to
    ''' 1500, and every record offset in VelrorenFiles is built on it.
    ''' </summary>
    Public Start_byte, Sp_Start As Long
    Public GeoDataArray() As Single
    ''' <summary>
    ''' Sp_Size is the file length from LOF. Sp_Samples is the per-trace sample count after it is
    ''' rounded down to a multiple of 4, and it sets both the 16-bit input record stride (Sp_Samples
    ''' * 2 + 40) and the Single temp stride ((Sp_Samples + 4) * 4).
    ''' </summary>
    Public Sp_Size, SP_ScansSecond, Sp_Samples As Long
    Public Sp_SampleRate As Double
    Public Sp_Ch_N, Sp_bits As Short
    ''' <summary>
    ''' Number of whole trace records in the file; it bounds the marker scan and the conversion
    ''' loop.
    ''' </summary>
    Public Sp_Amount As Integer
    ''' <summary>
    ''' For GSF files MaxB_y is set to 32767, and GSF_SP writes that value as the flag sample of
    ''' each marked trace in the temp file.
    ''' </summary>
    Public Sp_position As Single, Time_Range, MaxB_y, min_y As Single
    Public DConst As Single
    Public MonthM, DayM, HourM, MinM, SekM As String
    Public YearM As Short
    Public AmountPoins As Integer
    Public SP_ScansMeter As Single
    Public PalDirAdd, PaN As String
    Public GSF_Created As String
    Public SPBackGr As Integer
    ''' <summary>
    ''' Starts as the marker count from the header and is then replaced by the number of marker
    ''' words actually found, which bounds the reads of TrMarker.
    ''' </summary>
    Public SP_MarkerAm As Integer
    Public SP_dist As Single
    ''' <summary>
    ''' Header byte at position 76; the values 0, 10 and 11 each choose a SystemU description.
    ''' </summary>
    Public SP_System As Byte
    Public SP_MBc As Short
    ''' <summary>
    ''' Filled from Single header fields, so these filter frequencies are rounded to whole numbers.
    ''' </summary>
    Public LP_fr, HP_fr As Long
    Public Stacking As Single
    Public LPFir As Single
    Public HPFir As Single
    Public Sp_Pos As Single
    Public SP_GPS As Byte
    Public IsGaia_File As Boolean
    Public IsGSF_File As Boolean
    Public IsDzt_File As Boolean
    Public IsMala_File As Boolean
    Public IsSegy_File As Boolean
    Public IsSeg2_File As Boolean
    Public IsSensors_File As Boolean
    Public IsIDS_File As Boolean
    Public TextString() As Byte
    Public MarkerArrays() As Long
    Public IsFile As Short
    Public WiggleScrolling As Boolean
    Public SelectedFileName As String
    ''' <summary>
    ''' Set True when a GSF conversion runs to the end without an error or a cancel; the error path
    ''' and the cancel button set it False.
    ''' </summary>
    Public NotCorrupted As Boolean
    Public FileReadOnlyCopy As String
    ''' <summary>
    ''' Path that Read_gsf_Files and its helpers open for reading, while OpenFileName only supplies
    ''' the displayed name.
    ''' </summary>
    Public OpenFileRealPath As String
    Public OpenFileName As String
    Public HederText As String
    Public Aktivate As Boolean
    Public ShowAscan As Short

    Public TextArray() As String

    Public SpArray() As Single

    Public TempFileStart As Long
    Public HS_Value As Long
    Public AktivForm As Form
    Public StopScralling As Boolean
    Public ScansBscan As Short
    Public ScansBscanGSkip As Short
    Public Moving_HS As Long
    Public MovingBack As Boolean
    Public MovingFast As Boolean
    Public FastBack As Boolean
    Public StepToMove As Short
    Public SpAmMove As Long
    Public TempSize As Long
    Public ToBmpArray() As Byte
    Public BscanArray() As Single
    Public StepSAmp As Integer
    Public BscWigg As Short
    Public Dep As Single
    Public Un_dp As Short
    Public LSet As Short
    Public RSet As Short

    Public useRed As Integer
    Public useGreen As Integer
    Public useBlue As Integer
    Public SelColor As Color
    Public useRed_A_s As Integer
    Public useGreen_A_s As Integer
    Public useBlue_A_s As Integer
    Public SelColor_A_s As Color
    Public useRed_A_l As Integer
    Public useGreen_A_l As Integer
    Public useBlue_A_l As Integer
    Public SelColor_A_l As Color
    Public SelectedFormTag As Form
    Public GSet As Short

    Public ShowL As Short
    Public ShowR As Short
    Public ShowG As Short
    Public SL_l As Short
    Public TrNr_FS As Short
    Public PalNr_FS As Short
    Public NewPalette As Boolean
    Public PalName As String
    Public Pal1N As String
    Public Pal2N As String
    Public Pal3N As String
    Public Pal4N As String
    Public Pal5N As String
    Public Pal6N As String
    Public Pal7N As String
    Public Pal8N As String
    Public Pal1T As Short
    Public Pal2T As Short
    Public Pal3T As Short
    Public Pal4T As Short
    Public Pal5T As Short
    Public Pal6T As Short
    Public Pal7T As Short
    Public Pal8T As Short
    Public CreateNewPalette As Boolean
    Public Pal_to_Remove As Short
    Public PaletteNewName As String
    Public PaletteNewNameNoPath As String
    Public OpenPalName As String
    Public TrN As Short
    Public PalNameFileTran As String
    Public PCA As Short
    Public Palette_Temp_File As String
    Public TransformPath As String

    Public S0 As Short
    Public ShowPositionTrace As Long
    Public ShowPositionDistance As Single
    Public useRed_W_b As Integer
    Public useGreen_W_b As Integer
    Public useBlue_W_b As Integer
    Public SelColor_W_b As Color
    Public useRed_W_l As Integer
    Public useGreen_W_l As Integer
    Public useBlue_W_l As Integer
    Public SelColor_W_l As Color
    Public WiggleArray() As Single
    Public AmWig, W_A, W_Spn, W_Ch As Short
    Public AScFile As String
    Public ScrollBscan As Boolean
    Public Wiggle_MovingBack As Boolean
    Public MovingHS_wigg As Long
    Public WigStep As Short
    Public VertionNr As String
    Public FileName_noPath As String
    Public AppFPath As String
    Public PointedTime As Single
    Public DontShowGain As Boolean
    Public MousePoint As Boolean
    Public APDataPath As String
    Public RecentCount As Integer

    Public Fl1 As String
    Public Fl2 As String
    Public Fl3 As String
    Public Fl4 As String
    Public Fn1 As String
    Public Fn2 As String
    Public Fn3 As String
    Public Fn4 As String
    Public Rs1 As Short
    Public Rs2 As Short
    Public Rs3 As Short
    Public Rs4 As Short
    Public OpenResFile_Path As String
    Public OpenResFile As String
    Public Rs_s As Integer
    Public X_l As Short
    Public MyPalettePX As ColorPalette
    Public Pro As Short
    Public PDFDir As String
    Public WpalPath As String
    Public VXP As Short
    Public DrawCursor As Boolean
    Public RangeValue As Single
    Public DepShow As String
    Public RightStepR As Single
    Public TotalVR As Single

    Public useRed_Mar As Integer
    Public useGreen_Mar As Integer
    Public useBlue_Mar As Integer
    Public SelColor_Mar As Color
    Public UndoRedoPath As String
    Public Bg As String
    Public INIDirectory As String

End Module
