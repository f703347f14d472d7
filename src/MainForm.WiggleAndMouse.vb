' Draws a scrollable wiggle (trace) view of data stored in a binary temp file and turns mouse
' positions on the picture into trace, sample, time and distance values for the status bar. A
' 256-entry color palette is loaded from its own binary file, and ApplyWiggSettings sizes the
' horizontal scroll bar. UppdateWiggle reads a window of traces at the scroll position and
' rasterizes them into ToBmpArray for BeginDrawWiggl. The mouse handlers share form-level state
' with these methods, such as AmWig_val, the scroll values, Bsc_Width and the selection flags.
' UppdateLocalSettings fills the local copies of scan count, sample count and scans-per-meter from
' labels.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Drawing.Graphics
Imports System.Drawing.Image
Imports System.Drawing.Font
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the red, green and blue bytes in three separate passes over the palette file, one
    ''' channel per pass. It then copies them into a ColorPalette that becomes MyPaletteWiggle.
    ''' </summary>
    Public Sub DrawBMP_Paletter_Wiggle()
        Dim Awb As Byte
        Dim Rw As Short
        Dim Gw As Short
        Dim Bw As Short
        Dim SbPWig As Bitmap
        Dim AB As Integer
        Dim RowsSh As Short
        Dim IwIG As Integer
        Dim PalPos As Short
        Dim Sm As Short
        Dim MyPaletteWigglen As Drawing.Imaging.ColorPalette
        On Error GoTo Eslut
        'Create palette
        Sm = 25 ' BytePos in Offset File
        PalPos = 0
        ' FreeFile returns an unused file number, so this handle cannot collide with other open
        ' files.
        IwIG = FreeFile()
        FileOpen(IwIG, PublicSettings.WpalPath, OpenMode.Binary)
        ' Each palette entry is 4 bytes, starting at 1-based byte 25: red at 25, green at 26, blue
        ' at 27, then the next entry at 29, up to entry 255 at the end of a 1048-byte file. RowsSh
        ' is a Short, so a position past 32767 raises an error and ends the sub at Eslut.
        For RowsSh = Sm To LOF(IwIG) - 1 Step 4
            FileGet(IwIG, Awb, RowsSh)
            R_ArrayP(PalPos) = Awb
            PalPos = PalPos + 1
        Next
        ' The index is reset so that each channel fills its array from entry 0 and stays aligned
        ' with the other channels.
        PalPos = 0
        For RowsSh = Sm + 1 To LOF(IwIG) - 1 Step 4
            FileGet(IwIG, Awb, RowsSh)
            G_ArrayP(PalPos) = Awb
            PalPos = PalPos + 1
        Next

        PalPos = 0
        For RowsSh = Sm + 2 To LOF(IwIG) - 1 Step 4
            FileGet(IwIG, Awb, RowsSh)
            B_ArrayP(PalPos) = Awb
            PalPos = PalPos + 1
        Next
        FileClose(IwIG)
        ' ColorPalette has no public constructor, so the palette is taken from a throwaway 1x1
        ' bitmap and the bitmap is disposed at once. The loop below writes 256 entries, so
        ' formatPal needs a palette at least that large; otherwise the error jumps to Eslut.
        SbPWig = New Bitmap(1, 1, formatPal)
        MyPaletteWigglen = SbPWig.Palette
        SbPWig.Dispose()
        For AB = 0 To 255
            Rw = R_ArrayP(AB)
            Gw = G_ArrayP(AB)
            Bw = B_ArrayP(AB)
            ' Every entry is fully opaque (alpha 255), whatever the file holds.
            MyPaletteWigglen.Entries(AB) = Color.FromArgb(255, Rw, Gw, Bw)
        Next
        ' MyPaletteWiggle is replaced only when every step succeeded; an error keeps the previous
        ' palette.
        MyPaletteWiggle = MyPaletteWigglen
' Both the normal path and the error path arrive here, so the file handle is released either way.
Eslut:
        FileClose(IwIG)
    End Sub
    ''' <summary>
    ''' Does nothing when the view is not in wiggle mode. Otherwise it rebuilds the bitmap and
    ''' palette, then works out how many traces fit on screen and how far the scroll bar may go.
    ''' </summary>
    Public Sub ApplyWiggSettings()
        If PublicSettings.BscWigg = 0 Then Exit Sub
        GorBMP()
        DrawBMP_Paletter_Wiggle()
        HS_Wigg.Width = picWattefall.Width
        ' The label texts are converted implicitly because Option Strict is Off, so a non-numeric
        ' label raises a conversion error.
        W_Spn_val = lblW_Spn.Text
        W_Ch_val = lblW_ch.Text
        W_A_val = lblW_a.Text
        ' The number of visible traces is the picture width divided by the trace spacing. For
        ' example, 600 px / 6 gives 100, capped below at Sp_AmountLoc - 1.
        AmWig_val = CType((picWattefall.Width / W_Spn_val), System.Int16)
        If AmWig_val >= Sp_AmountLoc Then AmWig_val = Sp_AmountLoc - 1
        If Sp_AmountLoc < AmWig_val Then AmWig_val = Sp_AmountLoc - 1
        TempSize_val = lblTsize.Text
        If (Sp_AmountLoc - AmWig_val - 1) > 0 Then
            ' Each trace record occupies (Sp_SamplesLoc + 4) values of 4 bytes. With 512 samples,
            ' that is 2064 bytes.
            Samp4 = ((Sp_SamplesLoc + 4) * 4)
            ' The scroll maximum is the traces in the file minus the visible ones, minus 1.
            ' Example: a 2,064,000-byte file holds 1000 records, so with 100 visible traces the
            ' result is (2,064,000 - 206,400) / 2064 - 1 = 899.
            HS_Wigg.Maximum = CInt((TempSize_val - (Sp_SamplesLoc + 4) * 4 * AmWig_val) / Samp4 - 1)
            HS_Wigg.Minimum = 0
            HS_Wigg.Value = 0
            HS_Wigg.Visible = True
            HS_Wigg.Enabled = True
        Else
            HS_Wigg.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the traces visible at the HS_Wigg position and draws each as a line plus optional
    ''' shaded fill into ToBmpArray, using 128 as the marked-pixel value. BeginDrawWiggl and a ruler
    ''' refresh follow.
    ''' </summary>
    Public Sub UppdateWiggle()
        'This sub uppdates Wiggle view
        Dim SS As Long
        Dim bsLat As Long
        Dim MeDepF1 As Integer
        Dim NumeRy_val As Long
        Dim ScaNst As Long
        Dim vel_1 As Single
        Dim TaBS As Short
        Dim SSs As Long
        Dim SsSi As Long
        Dim TrNum As Long
        Dim BoSs As Long
        Dim TsNapos As Single
        Dim ScnR As Short
        Dim TscNp As Long
        On Error GoTo SiLut
        ' MovWigg blocks re-entry while a redraw is still running; both exit paths clear it again.
        If MovWigg Then Exit Sub
        MovWigg = True
        Dim Ri As Long
        Ri = PublicSettings.W_A + 1
        MeDepF1 = FreeFile()
        SS = 0

        ' ReDim to this upper bound gives NumeRy_val + 1 elements, enough for AmWig_val full trace
        ' records.
        NumeRy_val = AmWig_val * (Sp_SamplesLoc + 4)
        ReDim WigglArray(NumeRy_val)
        If HS_Wigg.Value < 0 Then HS_Wigg.Value = 0

        ' FileGet positions are 1-based, hence the + 1. For example, scroll value 10 with 512
        ' samples starts at byte 20,641.
        ScaNst = HS_Wigg.Value * (Sp_SamplesLoc + 4) * 4 + 1
        MyTmpFile_val = lblTempF.Text
        FileOpen(MeDepF1, MyTmpFile_val, OpenMode.Binary)
        'Check file size and change values approperly
        If (WigglArray.Length * 4) > LOF(MeDepF1) Then
            NumeRy_val = (LOF(MeDepF1) / 4) - 1
            ReDim WigglArray(NumeRy_val)
        End If

        FileGet(MeDepF1, WigglArray, ScaNst)
        FileClose(MeDepF1)

        'Setting values
        lblAmWig.Text = AmWig_val

        ' The raster has SizeS rows of Sp_SamplesLoc entries each, one row per horizontal pixel
        ' position. It leaves W_A + 1 rows of margin on each side. Example: W_A 5, 100 traces,
        ' spacing 6 gives 12 + 594 + 1 = 607 rows. ReDim clears it to 0, so unmarked pixels stay
        ' 0.
        NumeRy_val = ((Ri * 2 + (AmWig_val - 1) * PublicSettings.W_Spn + 1) * Sp_SamplesLoc)
        ReDim PublicSettings.ToBmpArray(NumeRy_val)
        SizeS = Ri * 2 + (AmWig_val - 1) * PublicSettings.W_Spn + 1

        BoSs = PublicSettings.W_A + 1
        ' This is the shading threshold, the share of Max_Y_val above (100 - Pro) percent. For
        ' example, Pro 70 gives 30% of Max_Y_val.
        TsNapos = Max_Y_val * (100 - PublicSettings.Pro) / 100
        If AmWig_val > Sp_AmountLoc Then AmWig_val = Sp_AmountLoc - 1

        For TrNum = 0 To AmWig_val - 1
            ' BoSs starts each trace at its baseline row, so the connecting segment below begins
            ' from the baseline rather than from the previous trace.
            BoSs = Ri + TrNum * PublicSettings.W_Spn
            For SsS = 0 To Sp_SamplesLoc - 1
                ' SS is this trace's baseline row: the margin Ri plus TrNum spacings.
                SS = Ri + TrNum * PublicSettings.W_Spn
                ' Samples are the first Sp_SamplesLoc values of each record; the 4 extra values
                ' per record are skipped.
                ScaNst = (Sp_SamplesLoc + 4) * TrNum + SsS
                ' The sample is scaled so that Max_Y_val spans 2 * W_A + 1 rows. For example, W_A
                ' 5, Max_Y_val 1000 and a sample of 500 give 5.5 rows of deflection.
                vel_1 = (WigglArray(ScaNst) * (2 * PublicSettings.W_A + 1)) / Max_Y_val
                ' Mode 1 shades the rows between the threshold and the deflection when the sample
                ' lies above the positive threshold.
                If PublicSettings.W_Ch = 1 Then
                    ScnR = CInt((Fix(TsNapos) * (2 * PublicSettings.W_A + 1)) / (Max_Y_val))
                    If ScnR < vel_1 Then
                        For SsSi = ScnR To CInt(vel_1)
                            TaBS = SS + SsSi
                            ' The clamp keeps the shading within W_A rows of the baseline, so one
                            ' trace cannot paint into the next.
                            If TaBS > SS + PublicSettings.W_A Then TaBS = SS + PublicSettings.W_A
                            If TaBS < SS - PublicSettings.W_A Then TaBS = SS - PublicSettings.W_A
                            ' Rows are counted from 1 in this formula, so row 1 maps to offset 0
                            ' in the flat array.
                            TscNp = ((TaBS - 1) * Sp_SamplesLoc + SsS)
                            PublicSettings.ToBmpArray(TscNp) = 128
                        Next
                    End If
                End If

                ' Mode 2 is the mirror case: it shades between the deflection and the negative
                ' threshold when the sample lies below it.
                If PublicSettings.W_Ch = 2 Then
                    ScnR = CInt(-(Fix(TsNapos) * (2 * PublicSettings.W_A + 1)) / (Max_Y_val))
                    If ScnR > vel_1 Then
                        For SsSi = CInt(vel_1) To ScnR
                            TaBS = SS + SsSi
                            If TaBS > SS + PublicSettings.W_A Then TaBS = SS + PublicSettings.W_A
                            If TaBS < SS - PublicSettings.W_A Then TaBS = SS - PublicSettings.W_A
                            TscNp = ((TaBS - 1) * Sp_SamplesLoc + SsS)
                            PublicSettings.ToBmpArray(TscNp) = 128
                        Next
                    End If
                End If

                ' The deflection is rounded up and clamped to the trace's band, like the fill
                ' above.
                bsLat = SS + (Math.Ceiling(vel_1))
                If bsLat > SS + PublicSettings.W_A Then bsLat = SS + PublicSettings.W_A
                If bsLat < SS - PublicSettings.W_A Then bsLat = SS - PublicSettings.W_A
                ' Every row between the previous sample's row and this one is marked, which keeps
                ' the trace line continuous when it jumps several rows between adjacent samples.
                If bsLat > BoSs Then
                    For SsSi = BoSs To bsLat - 1
                        TscNp = ((SsSi - 1) * Sp_SamplesLoc + SsS)
                        PublicSettings.ToBmpArray(TscNp) = 128
                    Next
                End If
                If bsLat < BoSs Then
                    For SsSi = bsLat To BoSs
                        TscNp = ((SsSi - 1) * Sp_SamplesLoc + SsS)
                        PublicSettings.ToBmpArray(TscNp) = 128
                    Next
                End If
                TscNp = ((bsLat - 1) * Sp_SamplesLoc + SsS)
                PublicSettings.ToBmpArray(TscNp) = 128
                ' The current row becomes the starting point for the next sample's segment.
                BoSs = bsLat
            Next
        Next

        BeginDrawWiggl()
        G_Ruler.Refresh()

        MovWigg = False
SiLut:
        ' An error above ends the redraw here; the file is closed and the next update may run.
        FileClose(MeDepF1)
        MovWigg = False
    End Sub

    Private Sub picWattefall_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picWattefall.DoubleClick

    End Sub

    Private Sub picWattefall_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles picWattefall.DragDrop

    End Sub

    ''' <summary>
    ''' Stores the click point and mode, resets both crosshair lines, then converts the click into
    ''' start scan/sample and trace, distance and time values for the status bar.
    ''' </summary>
    Private Sub picWattefall_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWattefall.MouseDown
        'This sub wos create for away to find value in ascan
        Dim LeftInd As Long
        Dim SelOne As Long
        Dim SSiz As Long

        On Error Resume Next

        PublicSettings.MousePoint = True
        Y_e = e.Y
        X_e = e.X
        ShPo = False
        Bsc_left = picWattefall.Left + 2
        Bsc_top = picWattefall.Top + 2
        Bsc_Height = picWattefall.Height - 2
        Bsc_Width = picWattefall.Width - 2

        'This line removes associated  location so we can mark it as a potential sample seting the point 0,0
        mMouseLoc.X = 0
        mMouseLoc.Y = 0
        mPoints.Clear()
        mPoints = New System.Collections.Generic.List(Of Point)
        mPoints.Add(New Point(0, 0))
        'clears previously made draw
        DrawLine(mPoints(mPoints.Count - 1), mMouseLoc)

        mMouseLoc_vert.X = 0
        mMouseLoc_vert.Y = 0
        mPoints_vert.Clear()
        mPoints_vert = New System.Collections.Generic.List(Of Point)
        mPoints_vert.Add(New Point(0, 0))

        DrawLine_vert(mPoints_vert(mPoints_vert.Count - 1), mMouseLoc_vert)

        X_right = Bsc_left + Bsc_Width
        Y_bottom = Bsc_top + Bsc_Height


        ' The skip value and mode are read from labels on every press, so label changes apply to
        ' the next click.
        ScansBscanGSkip = Val(lblScansBscanGSkip.Text)
        BscWigg = Val(lblWigg.Text)

        ' Record start
        If BscWigg = 0 Then
            If HS.Value < 0 Then
                SelOne = 0
                SSiz = 0
            Else
                SelOne = HS.Value
                SSiz = HS.Value * (ScansBscanGSkip / ScansBscanLoc)
            End If
            LeftInd = SelOne + ScansBscanLoc
        Else
            If HS_Wigg.Value < 0 Then
                SelOne = 0
            Else
                SelOne = HS_Wigg.Value
            End If
            LeftInd = SelOne + AmWig_val
        End If

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            PublicSettings.MousePoint = True
            ' The x pixel is mapped to a scan: for example, x 300 of width 600 with 400 scans and
            ' SelOne 50 gives 250. The y pixel is mapped proportionally to a sample. Zero samples
            ' become 1, and scans below 1 become 2.
            Scan_Start = CType(((e.X * ScansBscan) / Bsc_Width + SelOne), Long)
            Samp_Start = CType(((e.Y * Sp_Samples) / VertRulHeith), Short)
            If Samp_Start = 0 Then Samp_Start = 1
            If Scan_Start < 1 Then Scan_Start = 2
            DrawLine(mPoints(mPoints.Count - 1), mMouseLoc)
            mPoints(0) = New Point(e.X + Bsc_left, Bsc_top)
            mMouseLoc.X = e.X + Bsc_left
            mMouseLoc.Y = Y_bottom

            DrawLine(mPoints(mPoints.Count - 1), mMouseLoc)
            DrawLine_vert(mPoints_vert(mPoints.Count - 1), mMouseLoc_vert)
            mPoints_vert(0) = New Point(Bsc_left, e.Y + Bsc_top)
            mMouseLoc_vert.X = X_right
            mMouseLoc_vert.Y = e.Y + Bsc_top
            DrawLine_vert(mPoints_vert(mPoints_vert.Count - 1), mMouseLoc_vert)
            If ShowAscan = 0 Then MDIParent1.UpdateStatusBar()
            TraseMDI = Trase_Nr
            Ruler_Right.Invalidate()
            Ruler_Left.Invalidate()

        End If
        X_right = Bsc_left + Bsc_Width
        Y_bottom = Bsc_top + Bsc_Height

        If BscWigg = 0 Then
            ' The trace number is truncated with Fix, so every pixel within one trace's width maps
            ' to the same trace.
            Trase_Nr = (Fix(((e.X * ScansBscanLoc) / Bsc_Width)) + SelOne)
            ' A scans-per-meter value of 0 sets GSet instead of computing a distance.
            If SP_ScansMeter_loc <> 0 Then
                DistPointInfo = ((Math.Ceiling((((e.X - 2) * ScansBscanGSkip) / Bsc_Width)) + SSiz) / SP_ScansMeter_loc)
            Else
                GSet = 1
            End If
            ShowPositionTrace = Math.Ceiling((((e.X - 2) * ScansBscanGSkip) / Bsc_Width) + SSiz) / (ScansBscanGSkip / ScansBscanLoc)
            ShowPositionDistance = Format(((((Math.Ceiling((e.X * ScansBscanGSkip) / Bsc_Width)) + SSiz) / SP_ScansMeter_loc)), "##.#")
        Else
            ' Wiggle
            If SP_ScansMeter_loc = 0 Then
                GSet = 1
            End If
            ' In wiggle mode the trace comes from the visible trace count. Position and distance
            ' are then derived from that trace number rather than from the pixel.
            Trase_Nr = (Fix(((e.X * AmWig_val) / Bsc_Width)) + SelOne)
            ShowPositionTrace = Math.Ceiling(Trase_Nr * (ScansBscanGSkip / ScansBscanLoc))
            ShowPositionDistance = (Math.Ceiling(Trase_Nr * (ScansBscanGSkip / ScansBscanLoc))) / SP_ScansMeter_loc
        End If

        ' Time is proportional to height. For example, y 200 of height 400 with a range of 100
        ' gives 50.0.
        PointedTime = (Format(Y_e * Time_Range_val / picWattefall.Height, "##.#"))
        MDIParent1.UpdateStatusBar()
    End Sub

    ''' <summary>
    ''' Tracks the pointer to update trace, time and distance readouts. While the left button is
    ''' held, it stretches the rubber band for FFT selection or crop/cut instead.
    ''' </summary>
    Private Sub picWattefall_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWattefall.MouseMove
        Dim LeftInd As Long
        Dim SelOne As Long
        Dim SSiz As Long

        DepShow = "n"
        ' Errors from label conversions or division are ignored so that mouse movement never stops
        ' on a bad value.
        On Error Resume Next

        X_pos = e.X
        Y_pos = e.Y

        Y_e = e.Y
        X_e = e.X

        On Error Resume Next
        ' If application is preforming any task don't refresh
        If OpeningFile Then Exit Sub

        MousePoint = True
        ' With trace info shown and no dialog open, the picture is repainted on each move.
        If TrInfo Then
            If Not DlgIn Then
                ShPo = False
                picWattefall.Invalidate()
            End If
        End If
        ' Record start of wattefall button press
        If BscWigg = 0 Then
            If HS.Value < 0 Then
                SelOne = 0
                SSiz = 0
            Else
                SelOne = HS.Value
                SSiz = HS.Value * (ScansBscanGSkip / ScansBscanLoc)
            End If
            LeftInd = SelOne + ScansBscanLoc
        Else
            If HS_Wigg.Value < 0 Then
                SelOne = 0
                SSiz = 0
            Else
                SelOne = HS_Wigg.Value
                SSiz = HS_Wigg.Value * (ScansBscanGSkip / ScansBscanLoc)
            End If
            LeftInd = SelOne + AmWig_val
        End If

        ' FFT selection: the rubber band follows the pointer, and the end scan/sample are clamped
        ' to the data size.
        If PartFFT Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                SelectionArea.Stretch(e.X + PL, e.Y + PT)   'Stretch the RubberBand to the current mouse position
                DrawW = e.X - StartDrawX
                DrawH = e.Y - StartDrawY
                Scan_End = (e.X * ScansBscanLoc) / Bsc_Width + SelOne
                Samp_End = (e.Y * Sp_Samples) / VertRulHeith
                If Samp_End > Sp_SamplesLoc Then Samp_End = Sp_Samples
                If Scan_End > Sp_AmountLoc Then Scan_End = Sp_AmountLoc

                picWattefall.Refresh()
                Exit Sub
            End If
        End If
        ' Crop or cut selects whole traces, so the band always stretches to the full picture
        ' height. Moves outside the picture interior are ignored.
        If DCrop Or DCut Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If e.X <= 0 Then Exit Sub
                If e.X >= Bsc_Width Then Exit Sub
                If e.Y <= 0 Then Exit Sub
                If e.Y >= picWattefall.Height - 1 Then Exit Sub
                If BscWigg = 0 Then
                    Trase_Nr = (Fix(((e.X * ScansBscanLoc) / Bsc_Width)) + SelOne - 1)
                Else
                    ' Unlike the other trace formulas, this wiggle case has no Fix, so the value
                    ' is rounded when stored.
                    Trase_Nr = (((e.X * AmWig_val) / Bsc_Width) + SelOne - 1)
                End If
                If ScansBscanGSkip > Sp_AmountLoc Then
                    If Trase_Nr >= Sp_AmountLoc - 1 Then Exit Sub
                End If

                SelectionArea.Stretch(e.X + PL, picWattefall.Height + PT)   'Stretch the RubberBand to the current mouse position
                DrawW = e.X - StartDrawX
                DrawH = picWattefall.Height

                Scan_End = ((e.X * ScansBscanLoc) / Bsc_Width) + SelOne - 1
                picWattefall.Refresh()
                Exit Sub
            End If
        End If
        ' Points on or outside the border produce no readout.
        If e.X <= 0 Then Exit Sub
        If e.X >= Bsc_Width Then Exit Sub
        If e.Y <= 0 Then Exit Sub
        If e.Y >= picWattefall.Height - 1 Then Exit Sub

        If BscWigg = 0 Then
            If SP_ScansMeter_loc = 0 Then
                GSet = 1
            End If
            ' Mouse-move trace numbers are one lower than those computed in picWattefall_MouseDown
            ' for the same pixel.
            Trase_Nr = (Fix(((e.X * ScansBscanLoc) / Bsc_Width)) + SelOne - 1)
            ShowPositionTrace = Math.Ceiling(((e.X * ScansBscanGSkip) / Bsc_Width) + SSiz - 1) / (ScansBscanGSkip / ScansBscanLoc)
        End If
        If BscWigg = 1 Then
            If SP_ScansMeter_loc = 0 Then
                GSet = 1
            End If
            Trase_Nr = (Fix(((e.X * AmWig_val) / Bsc_Width)) + SelOne - 1)
            ShowPositionTrace = Math.Ceiling(Trase_Nr * (ScansBscanGSkip / ScansBscanLoc))
        End If

        ' When more scans are shown than exist, positions past the last trace leave the previous
        ' readout unchanged.
        If ScansBscanLoc > Sp_AmountLoc Then
            If Trase_Nr >= Sp_AmountLoc - 1 Then Exit Sub
        End If
        If ScansBscanLoc > Sp_AmountLoc Then
            If Trase_Nr >= Sp_AmountLoc - 1 Then Exit Sub
        End If
        PointedTime = (Format(Y_e * Time_Range_val / (picWattefall.Height - 2), "##.#"))
        MousePoint = True

        ' The distance is refreshed only while the left button is not held.
        If Not e.Button = System.Windows.Forms.MouseButtons.Left Then
            ShowPositionDistance = Format(((((Math.Ceiling((e.X * ScansBscanGSkip) / Bsc_Width)) + SSiz) / SP_ScansMeter_loc)), "##.#")
        End If
    End Sub



    ''' <summary>
    ''' Clears the stored click point and pointer flag, then refreshes the status bar and repaints.
    ''' DoEvents lets pending messages run before the flags are cleared.
    ''' </summary>
    Private Sub picWattefall_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWattefall.MouseUp
        X_e = 0
        Y_e = 0
        System.Windows.Forms.Application.DoEvents()
        PublicSettings.MousePoint = False
        DrawCursor = False
        PublicSettings.MousePoint = False
        MDIParent1.UpdateStatusBar()
        picWattefall.Invalidate()
    End Sub

    Private Sub Ruler_Left_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ruler_Left.Click

    End Sub

    Private Sub picPalette_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub HS_Wigg_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles HS_Wigg.LostFocus

    End Sub

    ''' <summary>
    ''' WiggleScrolling suppresses redraws while it is set; otherwise each value change reloads the
    ''' view.
    ''' </summary>
    Private Sub HS_Wigg_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HS_Wigg.ValueChanged
        If WiggleScrolling Then Exit Sub
        UppdateWiggle()
    End Sub




    ''' <summary>
    ''' Places picPal2 just below the picture and scroll bar, centered on the form, at half the
    ''' picture width capped at 256. Any error skips the remaining layout steps.
    ''' </summary>
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error GoTo SetWithError
        PW = picWattefall.Width
        PH = picWattefall.Height
        picPal2.Top = picWattefall.Top + picWattefall.Height + HS.Height + 5
        picPal2.Width = picWattefall.Width / 2
        If picPal2.Width > 256 Then picPal2.Width = 256
        picPal2.Left = (Me.Width / 2) - (picPal2.Width / 2)
        picPal2.Visible = True
SetWithError:
    End Sub

    Private Sub MainForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' With zoom off the range comes from lblRange, and otherwise from lblRV.
        If lblDoZoom.Text = "0" Then
            RangeValue = lblRange.Text
        Else
            RangeValue = lblRV.Text
        End If
    End Sub

    Private Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        On Error GoTo LBLdep
            ' Only a nonzero depth replaces Dep; non-numeric text raises an error that skips the
            ' assignment.
            If CDbl(lblDep.Text) <> 0 Then
                Dep = lblDep.Text
            End If
LBLdep:
    End Sub


    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CalluppdateRuller()
    End Sub

    Private Sub HS_Wigg_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HS_Wigg.Scroll

    End Sub

    Private Sub G_Ruler_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles G_Ruler.Click

    End Sub

    ''' <summary>
    ''' Scans the temp file and records in PreMarkerArray each trace whose first stored value equals
    ''' MaxB_y. Other entries stay 0. Trace 0 is never tested because the loop starts at 1.
    ''' </summary>
    Private Sub GetMarkersNoW()
        'This sub find Markers without walues
        On Error Resume Next
        Dim ME_mArk As Integer
        Dim SCans As Long
        Dim SAMPz As Single
        Dim LocSSizeMArk As Long

        If SP_MarkerAm > 0 Then
            ' Prepared to store markers
            ME_mArk = FreeFile()
            FileOpen(ME_mArk, MyTmpFile_val, OpenMode.Binary)
            ReDim PreMarkerArray(Sp_AmountLoc)

            For SCans = 1 To Sp_AmountLoc - 1

                ' Record SCans starts at SCans * (Sp_SamplesLoc + 4) * 4 + 1, using the same
                ' 1-based layout as UppdateWiggle.
                LocSSizeMArk = SCans * (Sp_SamplesLoc + 4) * 4 + 1
                FileGet(ME_mArk, SAMPz, LocSSizeMArk)
                If SAMPz = MaxB_y Then

                    PreMarkerArray(SCans) = SCans

                End If
            Next
            FileClose(ME_mArk)
        End If
    End Sub

    Private Sub Button1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        picWattefall.Refresh()
    End Sub

    ''' <summary>
    ''' Copies label texts into the local fields that the wiggle and mouse calculations read, so
    ''' label changes reach those calculations only after this runs.
    ''' </summary>
    Public Sub UppdateLocalSettings()
        SP_ScansMeter_loc = lblScMet.Text
        TimeRangeLoc = lblRange.Text
        Sp_AmountLoc = lblAmScans.Text
        Sp_SamplesLoc = lblSampl.Text
        ScansBscanLoc = lblScansBscan.Text
        NgrLoc = lblNgr.Text

    End Sub

End Class
