' Lays out the time and depth rulers of the main form, captions them, and builds the colour bar.
' CalculateTimeRange works out the visible time span, either from the zoom window or from the full
' range in lblRange. It then tries a fixed ladder of step sizes and keeps the first one that gives
' 4 to 10 ruler divisions. RecalculateDepth runs the same kind of search on Dep, accepting 4 to 8
' divisions. Both leave their results in form-level fields and labels, where the rest of the form
' reads them. GorBMP has to run before DrawBMP_Paletter: it creates PalBitmap1 over an unmanaged
' ramp of palette indexes, which DrawBMP_Paletter then colours with a palette read from a file.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Math
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works out the visible time span and picks a ruler step for it. With zoom on, the span comes
    ''' from trimmed sample counts or from the stored zoom start and end. With zoom off, it is the
    ''' full range from lblRange. Each search stage accepts the first step that gives 4 to 10
    ''' divisions and leaves with Exit Sub, so a later stage runs only when every earlier one has
    ''' failed.
    ''' </summary>
    Sub CalculateTimeRange()
        Dim Amount_Time As Long

        ' VertRulHeith is refreshed on every call, before any of the early exits below, so it
        ' always follows the ruler's current height.
        VertRulHeith = Ruler_Left.Height

        Dim Times_Delte As Single
        Dim Times_Delete_end As Single


        If lblDoZoom.Text = "1" Then


            ' lblRV holds "0" until a span has been computed, and in that case the span is derived
            ' from how many samples are cut off at each end. Example: Time_Range_val 100,
            ' Sp_SamplesLoc and Sp_Samples both 1000, Samp_Start 100 and Samp_End 800 give 10 cut
            ' at the start, 20 cut at the end, and a span of 70.
            If lblRV.Text = "0" Then
                Times_Delte = (Samp_Start * Time_Range_val) / Sp_SamplesLoc
                Times_Delete_end = ((Sp_SamplesLoc - Samp_End) * Time_Range_val) / Sp_Samples
                Dim TmRange As Single = Time_Range_val - Times_Delte - Times_Delete_end
                ' The span is stored as text rounded to two decimals; the "##" part prints no
                ' leading zero, so a span of 0.5 becomes ".50".
                RangeValue = Format(TmRange, "##.00")
                lblRV.Text = RangeValue
                ' lblStartTime receives the unrounded start time.
                lblStartTime.Text = Times_Delte
            Else
                ' Once lblRV no longer reads "0", the span is taken directly from StartTimeZoom
                ' and EndTimeZoom instead of from the sample counts.
                Dim testRaneg As Single = EndTimeZoom - StartTimeZoom
                RangeValue = Format(testRaneg, "##.00")
                Times_Delte = StartTimeZoom
                lblStartTime.Text = Times_Delte
                lblRV.Text = RangeValue
            End If

            ' Converts times back to sample indexes using samples per time unit. With the numbers
            ' above, koff_Zoom is 10, so a start of 10 maps to sample 100 and an end of 10 + 70 =
            ' 80 maps to sample 800.
            koff_Zoom = Sp_SamplesLoc / Time_Range_val
            Start_samp = Times_Delte * koff_Zoom
            lblStart_samp.Text = Start_samp

            ' The end time is read back from lblRV, so it uses the two-decimal rounded span rather
            ' than the unrounded value.
            Dim End_Time As Single = Times_Delte + Val(lblRV.Text)
            End_samp = End_Time * koff_Zoom
            lblEnd_Samp.Text = End_samp


        End If

        '########################################
        If lblDoZoom.Text = "0" Then
            ' With zoom off, the range text from lblRange becomes both the total range and the
            ' visible span. If lblDoZoom holds neither "0" nor "1", RangeValue keeps whatever
            ' value it had before.
            Time_Range_val = lblRange.Text
            RangeValue = Time_Range_val
        End If


        '#####################################################################
        '####################            Time            ############################
        '#####################################################################

        If RangeValue <= 1 Then
            ' A span of 1 or less starts with a tenth of the span as its step and ten steps.
            ' Because AmountSteps_Time is then nonzero, the 0.05 trial below is skipped and the
            ' search continues from 0.1.
            RangeStep_Time = RangeValue / 10
            Amount_Time = 10
            AmountSteps_Time = Amount_Time
        End If

        ' Each trial divides the span by a candidate step and stores the count in a Long, which
        ' rounds to the nearest whole number with halves going to even; counts from 4 to 10 are
        ' accepted. Example: a span of 3 gives 30, 15 and 12 for steps 0.1, 0.2 and 0.25, then 6
        ' at step 0.5, which is kept.
        If RangeValue <= 20 Then
            ' AmountSteps_Time is form state, so this 0.05 trial runs only when the count is
            ' already 0 on entry, which depends on the previous call or on the block above.
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 0.05
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If

            ' Clearing the count here makes every following AmountSteps_Time = 0 test true,
            ' because each successful trial leaves the sub at once; those tests act only as
            ' guards.
            AmountSteps_Time = 0
            RangeStep_Time = 0.1
            Amount_Time = RangeValue / RangeStep_Time
            If Amount_Time >= 4 And Amount_Time <= 10 Then
                AmountSteps_Time = Amount_Time
                Exit Sub
            End If

            If AmountSteps_Time = 0 Then
                RangeStep_Time = 0.2
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 0.25
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 0.5
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 0.75
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 1
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 2
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
        End If
        ' Spans above 20 start at step 2 and climb through larger steps. Example: a span of 100
        ' gives 50 at step 2 and 20 at step 5, then 10 at step 10, which is kept. A span of 20 or
        ' less that fits no trial above, such as 0.3, reaches the end of the sub with
        ' AmountSteps_Time at 0 and RangeStep_Time at 2.
        If RangeValue > 20 Then
            AmountSteps_Time = 0
            RangeStep_Time = 2
            Amount_Time = RangeValue / RangeStep_Time
            If Amount_Time >= 4 And Amount_Time <= 10 Then
                AmountSteps_Time = Amount_Time
                Exit Sub
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 5
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 10
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 20
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 25
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 50
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 100
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 150
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 200
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 250
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 300
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 350
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 400
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time >= 4 And Amount_Time <= 10 Then
                    AmountSteps_Time = Amount_Time
                    Exit Sub
                End If
            End If

            ' Last resort for very large spans: step 1000, or 4000 when 1000 would give more than
            ' 10 divisions, and the count is kept whatever it is. Example: a span of 20000 gives
            ' 20 at step 1000, so the step becomes 4000 and the count 5.
            If AmountSteps_Time = 0 Then
                RangeStep_Time = 1000
                Amount_Time = RangeValue / RangeStep_Time
                If Amount_Time > 10 Then
                    RangeStep_Time = 4000
                End If
                AmountSteps_Time = RangeValue / RangeStep_Time
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Chooses the depth ruler step for Dep the same way the time search does, but accepts 4 to 8
    ''' divisions and also writes the chosen count to lblAmSD. Every trial sets RangeStep_Depth
    ''' before it tests, so the step always holds the last candidate tried.
    ''' </summary>
    Sub RecalculateDepth()
        ' Any runtime error, such as a count too large for a Long, jumps to err_ at the end of the
        ' sub. The step fields then keep whatever the search had set up to that point.
        On Error GoTo err_
        Dim Amount_Depth As Long

        '#####################################################################
        '####################        Vertical            ############################
        '#####################################################################

        If Dep <= 10 Then
            ' The count is cleared first so every following guard is true; only an accepted trial
            ' leaves early. Example: Dep of 3 gives 150, 60, 30, 15 and 12 for steps 0.02 to 0.25,
            ' then 6 at step 0.5, which is kept.
            AmountSteps_Depth = 0
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.02
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If

            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.05
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.1
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.2
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.25
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.5
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 0.75
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 1
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If

            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 2
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If

            If AmountSteps_Depth = 0 Then
                ' Final trial for depths up to 10: a step of one eighth of Dep gives 8 divisions
                ' after rounding for any nonzero Dep, so it is accepted whenever it is reached.
                RangeStep_Depth = Dep / 8
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
        End If
        '################################################################################

        If Dep > 10 Then
            ' Depths above 10 start at step 2. Example: Dep of 30 gives 15 at step 2, then 6 at
            ' step 5, which is kept.
            AmountSteps_Depth = 0
            RangeStep_Depth = 2

            Amount_Depth = Dep / RangeStep_Depth
            If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                AmountSteps_Depth = Amount_Depth
                lblAmSD.Text = AmountSteps_Depth
                Exit Sub
            End If

            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 5
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If

            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 10
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 20
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 25
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 50
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 100
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 150
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 200
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 250
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 300
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 350
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If
            If AmountSteps_Depth = 0 Then
                RangeStep_Depth = 400
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth >= 4 And Amount_Depth <= 8 Then
                    AmountSteps_Depth = Amount_Depth
                    lblAmSD.Text = AmountSteps_Depth
                    Exit Sub
                End If
            End If

            If AmountSteps_Depth = 0 Then
                ' Same last resort as the time search: step 1000, switched to 4000 when 1000 gives
                ' more than 10 divisions, and the result is kept even when it falls outside 4 to
                ' 8.
                RangeStep_Depth = 1000
                Amount_Depth = Dep / RangeStep_Depth
                If Amount_Depth > 10 Then
                    RangeStep_Depth = 4000
                End If
                AmountSteps_Depth = Dep / RangeStep_Depth
                lblAmSD.Text = AmountSteps_Depth
                Exit Sub
            End If
        End If
err_:
    End Sub
    Private Sub Ruler_Left_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ruler_Left.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' While DoCorrection is True, maps the pointer's height on the left ruler to a time, measured
    ''' below a 12-pixel top margin and scaled over the full ruler height. Example: a 400-pixel
    ''' ruler, Time_Range_val 100 and e.Y 112 give SelsectedZero 25 and Y_e 100.
    ''' </summary>
    Private Sub Ruler_Left_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ruler_Left.MouseMove
        Dim Rlr_l As Single = Val(Ruler_Left.Height)

        If DoCorrection = True Then
            ' Points inside the top margin are ignored, so the pixel offset used below is never
            ' negative.
            If e.Y < 12 Then Exit Sub
            Y_c = e.Y
            SelsectedZero = ((Y_c - 12) * Time_Range_val) / Rlr_l
            ' Requests a repaint of the ruler; Y_e keeps the pixel offset below the margin.
            Ruler_Left.Invalidate()
            Y_e = Y_c - 12
        End If

    End Sub

    Private Sub Ruler_Left_PaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ruler_Left.PaddingChanged

    End Sub

    Private Sub SplitContainer1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer1.Click
        AktivateMe()
    End Sub

    Private Sub SplitContainer1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SplitContainer1.MouseDown
        AktivateMe()
    End Sub

    Private Sub SplitContainer1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer1.MouseHover

    End Sub

    ''' <summary>
    ''' Draws the axis captions around the rulers. Units come from lblUn_dp, where 0 is m, 1 is cm,
    ''' 2 is feet and 3 is inch. It paints Panel1, which holds the rulers.
    ''' </summary>
    Private Sub SplitContainer1_Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel1.Paint

        Dim fontOK As New Font("Arial", 8)
        Dim Dis_f As String
        Dim DepthStr As String
        Dim StrFr_u As String
        Dim StrFl_u As String

        Dim Myform As New Drawing.StringFormat

        Un_dpLoc = lblUn_dp.Text

        ' Any other unit code leaves StrFr_u as Nothing, which concatenates as an empty string, so
        ' the depth caption becomes just "Depth ".
        If Un_dpLoc = 0 Then StrFr_u = "(m)"
        If Un_dpLoc = 1 Then StrFr_u = "(cm)"
        If Un_dpLoc = 2 Then StrFr_u = "(feet)"
        If Un_dpLoc = 3 Then StrFr_u = "(inch)"


        '###############################################
        '########................Right Ruler....###########
        '###############################################
        If SL_l = 0 Then
            ' The right, first distance and left captions are drawn only when SL_l is 0. RSetLoc 0
            ' shows depth with its unit; RSetLoc 1 shows time in ms when IsSegy_File is True and
            ' in ns otherwise.
            If RSetLoc = 0 Then StrFl_u = "Depth " & StrFr_u
            If RSetLoc = 1 Then
                If IsSegy_File = True Then
                    StrFl_u = "Time (ms)"
                Else
                    StrFl_u = "Time (ns)"
                End If
            End If

            If ShowR = 0 Then
                Dim ln As Single = Ruler_Right.Left + Ruler_Right.Width
                e.Graphics.TranslateTransform(0, 0)
                Dim PrLn_lR As Short = Ruler_Right.Left + Ruler_Right.Width
                ' The vertical flag draws the caption top to bottom, starting at the right edge of
                ' Ruler_Right.
                Myform.FormatFlags = StringFormatFlags.DirectionVertical
                ' lblRRuler gets the same text so that its width can be used to pull the caption
                ' up from the middle of the form's height.
                lblRRuler.Text = StrFl_u
                Dim VcnHoc As Single = ((Me.Height) / 2) - lblRRuler.Width
                e.Graphics.DrawString(StrFl_u, fontOK, New SolidBrush(Color.Black), PrLn_lR, VcnHoc, Myform)
            End If

            '########################################################
            '##########            Horisontal....                 ############
            '########################################################

            If GSet = 0 Then
                Un_dpLoc = lblUn_dp.Text

                ' Feet and inch both caption the distance axis in feet, while m and cm both use m.
                If Un_dpLoc = 0 Or Un_dpLoc = 1 Then Dis_f = "Distance (m)"
                If Un_dpLoc = 2 Or Un_dpLoc = 3 Then Dis_f = "Distance (feet)"
            End If

            If GSet = 1 Then
                Dis_f = "Traces"
            End If
            Dim PrLn_Lp As Single = 0

            lblDRF.Text = Dis_f

            If ShowG = 0 Then
                ' Places the caption near the middle of the picture: half of picWattefall's width,
                ' shifted right by G_Ruler's left edge and back by the width of lblDRF, which
                ' carries the same text.
                Dim PrLn_uK As Single = (picWattefall.Width / 2) + G_Ruler.Left - lblDRF.Width
                ' Assigning FormatFlags replaces the vertical flag set earlier instead of adding
                ' to it.
                Myform.FormatFlags = StringFormatFlags.DisplayFormatControl
                e.Graphics.DrawString(Dis_f, fontOK, New SolidBrush(Color.Black), PrLn_uK, 10, Myform)
            End If


            '###############################################
            '########................Left Ruler....###########
            '###############################################
            If LSetLoc = 0 Then DepthStr = "Depth " & StrFr_u
            If LSetLoc = 1 Then
                If IsSegy_File = True Then
                    DepthStr = "Time (ms)"
                Else
                    DepthStr = "Time (ns)"
                End If
            End If

            If ShowL = 0 Then
                ' After a -90 degree rotation, a point (x, y) lands on screen at (y, -x). Drawing
                ' at (-Height/2, 6) therefore starts the caption 6 pixels from the left edge, half
                ' the form height down, reading bottom to top. The rotation stays on e.Graphics
                ' for the rest of this handler.
                Dim PrLn_Lp_Lo As Single = -(Me.Height / 2)
                e.Graphics.TranslateTransform(0, 0)
                e.Graphics.RotateTransform(-90)
                e.Graphics.DrawString(DepthStr, fontOK, New SolidBrush(Color.Black), PrLn_Lp_Lo, 6)
            End If

        End If
        '########################################################
        '##########            Horisontal....                 ############
        '########################################################

        If GSet = 0 Then
            ' This distance caption is drawn whatever the value of SL_l, this time with the
            ' SelColorCur brush.
            Un_dpLoc = lblUn_dp.Text

            If Un_dpLoc = 0 Or Un_dpLoc = 1 Then Dis_f = "Distance (m)"
            If Un_dpLoc = 2 Or Un_dpLoc = 3 Then Dis_f = "Distance (feet)"
        End If

        If GSet = 1 Then
            Dis_f = "Traces"
        End If
        Dim PrLn_L As Single = 0

        lblDRF.Text = Dis_f

        If ShowG = 0 Then
            Dim PrLn_u As Single = (picWattefall.Width / 2) + G_Ruler.Left - lblDRF.Width
            Myform.FormatFlags = StringFormatFlags.DisplayFormatControl
            e.Graphics.DrawString(Dis_f, fontOK, New SolidBrush(SelColorCur), PrLn_u, 10, Myform)
        End If


    End Sub

#Region "DrawColorBar"
    ''' <summary>
    ''' Builds the index ramp for the colour bar and wraps it in PalBitmap1 over unmanaged memory.
    ''' Every row holds palette indexes 0 to 254, with 255 folded into 254. The bitmap reads its
    ''' pixels from hGlob, so that block must stay allocated while PalBitmap1 is in use.
    ''' </summary>
    Sub GorBMP()

        ' Any failing statement is skipped and execution carries on with the next one, so errors
        ' in this sub pass silently.
        On Error Resume Next

        Dim il As Long, I As Long

        Dim B As Byte
        Dim totSize As Long

        Dim sz As Int32

        '############################################
        sz = Bred_bmp * Height_bmp                   '  Bred * HH
        totSize = sz
        ' ReDim takes an upper bound, so NyArray gets Bred_bmp * Height_bmp + 1 elements.
        ReDim NyArray(totSize)


        '###########################################
        Dim lc As Long = 0
        Dim gf As Short = 0
        ' The row loop counts down, but each pass writes the same 256 bytes at the next position,
        ' so the order does not change the contents; lc ends at Height_bmp * 256.
        For I = Height_bmp - 1 To 0 Step -1
            gf = gf + 1

            For il = 0 To 255
                B = CByte(il)
                ' Index 255 is never written, so palette entry 255, which DrawBMP_Paletter leaves
                ' unset, never appears in the bar.
                If B = 255 Then B = 254
                NyArray(lc) = B
                lc = lc + 1
            Next il


        Next I
        '####################################################

        ' The block is allocated on the first call and refilled with the same bytes after that.
        If hGlob = IntPtr.Zero Then hGlob = System.Runtime.InteropServices.Marshal.AllocHGlobal( _
            System.Runtime.InteropServices.Marshal.SizeOf(GetType(Byte)) * (NyArray.Length))

        '########################################################################
        'Copy Your array to unmanaged memory
        '#####################################################################
        System.Runtime.InteropServices.Marshal.Copy(NyArray, 0, _
            hGlob, NyArray.Length)

        ' Creates a 256 by 50 image with a row stride of 256 bytes, taking its pixels from hGlob,
        ' so the first 50 rows of the ramp form the bar.
        PalBitmap1 = New System.Drawing.Bitmap(256, 50, 256, formatPal, hGlob)

    End Sub
    ''' <summary>
    ''' Loads a palette file into R_Array, G_Array and B_Array, turns entries 0 to 254 into a
    ''' ColorPalette, and applies it to PalBitmap1, which GorBMP must already have created. PalName
    ''' falls back to lblPalette.Text when it is empty.
    ''' </summary>
    Sub DrawBMP_Paletter()

        Dim BYTESREAD As Byte
        Dim beo As Integer
        Dim bpos As Short
        Dim gpos As Short
        Dim rpos As Short
        Dim ii As Short
        Dim fn As Integer
        Dim lmp As Short = 25
        ii = 0
        fn = FreeFile()
        ii = 0
        If PalName = "" Then PalName = lblPalette.Text

        Try
            FileOpen(fn, PalName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

            ' FileGet positions are 1-based byte numbers. Reading from 25 in steps of 4 skips the
            ' first 24 bytes and takes the first byte of each 4-byte record; the green and blue
            ' loops start one and two bytes later, and the fourth byte is never read. Example: a
            ' 1048-byte file gives records at 25 to 1041, which is 255 records, matching indexes 0
            ' to 254 below.
            For rpos = lmp To LOF(fn) - 4 Step 4
                FileGet(fn, BYTESREAD, rpos)
                R_Array(ii) = BYTESREAD
                ii = ii + 1
            Next rpos
            ii = 0
            For gpos = lmp + 1 To LOF(fn) - 4 Step 4
                FileGet(fn, BYTESREAD, gpos)
                G_Array(ii) = BYTESREAD
                ii = ii + 1
            Next gpos

            ii = 0
            For bpos = lmp + 2 To LOF(fn) - 4 Step 4
                FileGet(fn, BYTESREAD, bpos)
                B_Array(ii) = BYTESREAD
                ii = ii + 1

            Next bpos

            FileClose(fn)

            ' ColorPalette has no public constructor, so a throwaway 1 by 1 bitmap in formatPal
            ' supplies one of the right kind; the bitmap can be disposed once its palette has been
            ' read.
            Dim bm As New Bitmap(1, 1, formatPal)
            Dim iPlt As ColorPalette = bm.Palette
            bm.Dispose()

            ' Only entries 0 to 254 are set, all fully opaque; entry 255 keeps whatever the
            ' temporary bitmap supplied.
            For beo = 0 To (254)
                Dim frm As Short = R_Array(beo)
                Dim fc As Short = G_Array(beo)
                Dim fb As Short = B_Array(beo)
                iPlt.Entries(beo) = Color.FromArgb(255, frm, fc, fb)
            Next beo
            ' CursorPalette takes the colour of index 0, the first record in the file.
            CursorPalette = Color.FromArgb(R_Array(0), G_Array(0), B_Array(0))
            MyPalette = iPlt
            ' The palette is assigned back as a whole, because editing the entries of a palette
            ' read from a bitmap does not change the bitmap itself; picPal2 is then refreshed to
            ' show the new colours.
            PalBitmap1.Palette = iPlt
            picPal2.Image = PalBitmap1
            picPal2.Refresh()

        Catch ex As Exception
            ' Any failure, such as a missing file, closes the file number and skips the rest, so
            ' the bar keeps its previous colours unless the palette was already applied.
            FileClose(fn)
        End Try
    End Sub

    Private Sub DrawBMP_Paletter_New()

    End Sub

#End Region
    ''' <summary>
    ''' Draws a line in screen coordinates from two points given relative to the form's client area.
    ''' DrawReversibleLine inverts the pixels it covers, so drawing the same line again erases it.
    ''' </summary>
    Private Sub DrawLine(ByVal srce As Point, ByVal dest As Point)

        srce = Me.PointToScreen(srce)

        dest = Me.PointToScreen(dest)

        ControlPaint.DrawReversibleLine(srce, dest, Color.Black)

    End Sub
    ''' <summary>
    ''' Works exactly like DrawLine; its points must also be relative to the form, not to a child
    ''' control.
    ''' </summary>
    Private Sub DrawLine_vert(ByVal srce As Point, ByVal dest As Point)

        srce = Me.PointToScreen(srce)

        dest = Me.PointToScreen(dest)

        ControlPaint.DrawReversibleLine(srce, dest, Color.Black)

    End Sub

    ''' <summary>
    ''' Rebuilds the two colours from their stored red, green and blue parts at full opacity.
    ''' Color.FromArgb throws ArgumentException if any part lies outside 0 to 255.
    ''' </summary>
    Sub UppdateAscan()

        SelColor_A_s = Color.FromArgb(useRed_A_s, useGreen_A_s, useBlue_A_s)
        SelColor_A_l = Color.FromArgb(useRed_A_l, useGreen_A_l, useBlue_A_l)
    End Sub
    ''' <summary>
    ''' Takes the trace number from HS's position and clamps it to 1..Sp_AmountLoc. Example: with
    ''' Sp_AmountLoc 500, a value of 0 becomes 1 and 520 becomes 500. If Sp_AmountLoc is below 1,
    ''' the upper clamp runs last and wins.
    ''' </summary>
    Sub RedrawAscan_Processing()

        Trase_Nr = HS.Value


        If Trase_Nr <= 0 Then
            Trase_Nr = 1
        End If

        If Trase_Nr >= Sp_AmountLoc Then
            Trase_Nr = Sp_AmountLoc
        End If

    End Sub


End Class
