' Writes the active radar profile, held in a temporary file of Single-valued trace records, to two
' output formats, and handles the main window's menu and toolbar commands. CreateFileGSF fills a
' fixed-offset binary header from the active MainForm's labels and shared module fields, writes
' every trace as 16-bit samples from byte 1500, then stamps marker values. It also stores the temp
' file's name in MyTmpFile. SaveMala writes a text .rad header plus a contiguous 16-bit body, and
' it reads MyTmpFile without setting it, so that name must already be valid. Most handlers act
' only when the active MDI child is a MainForm.
Imports PelmeLin.CleanFile
Imports PelmeLin.VelrorenFiles
Imports PelmeLin.GSII
Imports System.IO.File

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ' ShellExecute: shell32 is not to be had, so the stand-in in stubs/Shell32.vb serves it.

    Private Sub SaveMala()
        ' зберегти у форматі мала
        On Error GoTo ErrorHandle
        Dim RFreq As Single
        Dim n1, n2 As Integer
        Dim NumbScans As Long, sVal As Short
        Dim NSmpl, MaxB, XBak As Long
        Dim AsciData1, newfile As String
        Dim BbScans() As Short
        Dim KaScans As Single
        Dim AasciData() As Single, sValTmp As Short, Fdisc As Single
        Dim DistanceInterval As Single
        ' The .rad header and .mrk names are built from PathFile by swapping its extension. The
        ' binary sample body goes to PathFile itself.
        newfile = PathFile.Replace(".rd3", ".rad")
        AsciData1 = PathFile.Replace(".rd3", ".mrk")
        n1 = FreeFile()
        FileOpen(n1, newfile, OpenMode.Output)
        ' Sample interval in seconds, with Time_Range taken as nanoseconds; RFreq is its inverse
        ' in MHz. Example: Time_Range 100 and 512 samples give about 1.95e-10 s and 5120 MHz.
        Fdisc = Time_Range * 0.000000001 / Sp_Samples
        RFreq = 1 / Fdisc * 0.000001
        ' Stacking is shared state, so forcing it to at least 1 also changes what later saves see.
        If Stacking <= 0 Then Stacking = 1
        ' The interval is one metre divided by scans per metre, so 50 scans/m gives 0.02; zero or
        ' negative falls back to that same 0.02.
        If SP_ScansMeter <= 0 Then
            DistanceInterval = 0.02
        Else
            DistanceInterval = 1 / SP_ScansMeter
        End If

        Print(n1, "SAMPLES: " & CStr(Sp_Samples) & vbNewLine)
        Print(n1, "FREQUENCY: " & CStr(RFreq) & vbNewLine)
        Print(n1, "FREQUENCY STEPS: 1" & vbNewLine)
        Print(n1, "SIGNAL POSITION: 0" & vbNewLine)
        Print(n1, "RAW SIGNAL POSITION: 0" & vbNewLine)
        Print(n1, "DISTANCE FLAG: 1" & vbNewLine)
        Print(n1, "TIME FLAG: 0" & vbNewLine)
        Print(n1, "PROGRAM FLAG: 0" & vbNewLine)
        Print(n1, "EXTERNAL FLAG: 0" & vbNewLine)
        Print(n1, "TIME INTERVAL: 0.000000" & vbNewLine)
        Print(n1, "DISTANCE INTERVAL: " & CStr(DistanceInterval) & vbNewLine)
        Print(n1, "OPERATOR: " & vbNewLine)
        Print(n1, "CUSTOMER:" & vbNewLine)
        Print(n1, "SITE:" & vbNewLine)
        Print(n1, "ANTENNAS: 0" & vbNewLine)
        Print(n1, "ANTENNA ORIENTATION:" & vbNewLine)
        Print(n1, "ANTENNA SEPARATION: 0.000" & vbNewLine)
        Print(n1, "COMMENT: by PelmeLin" & vbNewLine)
        Print(n1, "TIMEWINDOW: 0" & vbNewLine)
        Print(n1, "STACKS: " & CStr(Stacking) & vbNewLine)
        Print(n1, "STACK EXPONENT: 1" & vbNewLine)
        Print(n1, "STACKING TIME: 0" & vbNewLine)
        Print(n1, "LAST TRACE: " & CStr(Sp_Amount) & vbNewLine)
        Print(n1, "STOP POSITION: " & CStr(Time_Range) & vbNewLine)
        Print(n1, "SYSTEM CALIBRATION: 0" & vbNewLine)
        Print(n1, "START POSITION:0.000000" & vbNewLine)
        FileClose(n1)

        ' Handle n1 is reused for the data file once the header file is closed.
        FileOpen(n1, PathFile, OpenMode.Binary)
        n2 = FreeFile()
        FileOpen(n2, MyTmpFile, OpenMode.Binary)

        NSmpl = 0
        ' sVal is the last index, so both buffers hold exactly Sp_Samples values.
        sVal = Sp_Samples - 1
        ReDim AasciData(sVal)
        ReDim BbScans(sVal)
        ReDim SaveMarkers(Sp_Amount)
        pbSave.Maximum = Sp_Amount + 1
        pbSave.Minimum = 0
        pbSave.Value = 0
        pbSave.Visible = True


        For MaxB = 0 To Sp_Amount - 1

            System.Windows.Forms.Application.DoEvents()

            pbSave.Value = MaxB
            ' Each temp record is Sp_Samples + 4 Singles of 4 bytes, at 1-based positions. With
            ' 512 samples a record is 2064 bytes and trace 1 starts at byte 2065.
            XBak = (MaxB) * (Sp_Samples + 4) * 4 + 1
            ' A record that would run past the end of the temp file ends the loop, so a short file
            ' yields fewer traces without raising an error.
            If XBak + (Sp_Samples + 4) * 4 > LOF(n2) + 1 Then Exit For

            ' FileGet fills only as many Singles as the buffer holds, so the 4 trailing values of
            ' each record are not read.
            FileGet(n2, AasciData, XBak)

            For NumbScans = 1 To sVal
                KaScans = AasciData(NumbScans)
                ' 8-bit data is scaled to the 16-bit range and clamped: 127 maps to 32767, and
                ' -128 would give -33025, clamped to -32767.
                If Sp_bits = 8 Then
                    KaScans = KaScans * 32767 / 127
                    If KaScans > 32767 Then KaScans = 32767
                    If KaScans < -32767 Then KaScans = -32767
                End If
                ' Int floors rather than rounds, so 25800.79 becomes 25800 and -0.5 becomes -1.
                sValTmp = Int(KaScans)
                BbScans(NumbScans) = sValTmp
            Next NumbScans
            ' Traces are packed with no padding: with 512 samples, trace 2 starts at byte 2049.
            NSmpl = (MaxB) * (Sp_Samples * 2) + 1
            FilePut(n1, BbScans, NSmpl)

        Next

        FileClose(n2)
        FileClose(n1)
        MsgBox("File saved")
        pbSave.Visible = False
        Exit Sub
ErrorHandle:
        ' Both handles are closed and the UI is restored whichever step failed.
        FileClose(n1, n2)
        MsgBox("File wasn't saved, please try again.")
        Me.Cursor = Cursors.Default
        pbSave.Visible = False
    End Sub

    Private Sub CreateFileGSF()
        On Error GoTo ErrorHandle
        Dim AasciData() As Single
        Dim BbScans() As Short
        Dim StBbScans() As Short
        Dim newsmpl As Integer
        Dim MyChild As MainForm
        Dim MaxB, NSmpl, XBak As Long
        Dim NumbScans, gip As Long
        Dim MaxSamples As Integer, sStr As Short, gprScansMeter As Integer
        Dim MyDate As Date

        Dim n1, n2 As Integer, RL As Short, tt As Long

        ' Create Header
        Dim nRes As String = Space(250)
        ' The existing file is deleted first because Binary mode does not truncate, and bytes past
        ' the new end would otherwise remain.
        If System.IO.File.Exists(PathFile) Then
            Kill(PathFile)
        End If

        MyDate = Date.Now
        CreatedTime = MyDate.ToString("MM/dd/yyyy HH/mm/ss")

        ' Trace m starts at byte 1500 + m * (Sp_Samples * 2 + 40), where the reader takes it.
        gip = 0
        ' The header is written only when a MainForm is active; the trace phase below runs either
        ' way.
        SelectedFormTag = Me.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            MyChild = CType(SelectedFormTag, MainForm)
            n2 = FreeFile()
            FileOpen(n2, PathFile, OpenMode.Binary)
            MyTmpFile = MyChild.lblTempF.Text
            SP_System = MyChild.lblSystem.Text
            n1 = FreeFile()
            FileOpen(n1, MyTmpFile, OpenMode.Binary)
            ' One temp record is Sp_Samples + 4 Singles, matching the stride read below.
            sStr = Sp_Samples + 4
            ReDim AasciData(sStr - 1)
            MaxSamples = gprSamples + 20
            ReDim BbScans(MaxSamples)

            DA_size = (gprSamples + 20) * Sp_Amount
            ReDim StBbScans(DA_size)
            gprRangeGainPoints = MyChild.lblAmountP.Text
            ' RGArray is filled from index 1 up to the point count. StGain_info therefore reads
            ' element 0, which this loop never assigns, and EndGain_info reads the last point.
            If gprRangeGainPoints > 0 Then
                For MaxB = 1 To gprRangeGainPoints
                    ReDim Preserve RGArray(MaxB)
                    RGArray(MaxB) = MyChild.lstGain.Items.Item(MaxB - 1)
                Next MaxB
                StGain_info = RGArray(0)
                EndGain_info = RGArray(gprRangeGainPoints)
            End If

            ' For a GSF source, the start and end gain come from the form labels instead of the
            ' gain list.
            If IsGSF_File = True Then
                StGain_info = MyChild.lblGStart.Text
                EndGain_info = MyChild.lblGEnd.Text
            End If
            BGR_info = MyChild.lblBackGr.Text
            gprDC = MyChild.lblDconst.Text

            FormatVertion = 0.1
            ' Each field goes to a fixed 1-based byte offset that the file's reader expects, so
            ' offsets must not shift.
            FilePut(n2, KeyWord, 1)
            FilePut(n2, FormatVertion, 5)
            FilePut(n2, CreatedTime, 9)

            gprSamples = Sp_Samples
            FilePut(n2, gprSamples, 30)

            gprScansMeter = SP_ScansMeter
            FilePut(n2, gprScansMeter, 32)

            gprScanSecond = SP_ScansSecond
            FilePut(n2, gprScanSecond, 34)

            gprRange = Time_Range
            FilePut(n2, gprRange, 36)

            FilePut(n2, gprPos, 40)

            FilePut(n2, gprHPFilters, 44)

            gprDC = (DConst)
            FilePut(n2, gprDC, 48)

            FilePut(n2, gprLPFilters, 52)

            gprStack = Stacking
            FilePut(n2, gprStack, 56)
            ' The three gain fields are written only when range gain is in use; otherwise those
            ' bytes are left unwritten.
            If RangeGainIndex > 0 Then
                FilePut(n2, RangeGainIndex, 58)
                FilePut(n2, StGain_info, 60)
                FilePut(n2, EndGain_info, 64)
            End If

            FilePut(n2, BGR_info, 69)
            SP_MarkerAm = MyChild.lblMarkerAm.Text
            FilePut(n2, SP_MarkerAm, 71)

            FilePut(n2, SP_System, 76)

            FilePut(n2, SP_GPS, 78)

            ' nRes is 250 spaces, so this always fills the reserved block starting at byte 100.
            If nRes <> "" Then FilePut(n2, nRes, 100)

            FileClose(n2)
            FileClose(n1)
        End If


        Me.Cursor = Cursors.WaitCursor

        n1 = FreeFile()
        FileOpen(n1, MyTmpFile, OpenMode.Binary)

        n2 = FreeFile()
        FileOpen(n2, PathFile, OpenMode.Binary)

        ' Each output trace takes Sp_Samples + 20 shorts. The last 20 are never assigned and stay
        ' zero because BbScans is re-created here.
        MaxSamples = Sp_Samples + 20
        ReDim BbScans(MaxSamples)
        DA_size = (gprSamples + 20) * Sp_Amount
        ReDim StBbScans(DA_size)
        ReDim SaveMarkers(Sp_Amount)
        pbSave.Maximum = Sp_Amount + 1
        pbSave.Minimum = 0
        pbSave.Value = 0
        pbSave.Visible = True
        For MaxB = 0 To Sp_Amount - 1

            System.Windows.Forms.Application.DoEvents()

            pbSave.Value = MaxB
            XBak = (MaxB) * (Sp_Samples + 4) * 4 + 1
            If XBak + (Sp_Samples + 4) * 4 > LOF(n1) + 1 Then Exit For

            FileGet(n1, AasciData, XBak)
            ' The record's first value is compared with MaxB_y; a match flags that trace in
            ' SaveMarkers for the marker pass.
            If SP_MarkerAm > 0 Then If AasciData(0) = MaxB_y Then SaveMarkers(MaxB) = 1

            If Sp_bits = 16 Then
                For NumbScans = 0 To Sp_Samples - 1
                    BbScans(NumbScans) = AasciData(NumbScans)
                Next NumbScans
            End If
            If Sp_bits = 8 Then
                For NumbScans = 0 To Sp_Samples - 1
                    ' Assigning to a Long rounds rather than truncates: 100 becomes 25800.79 and
                    ' then 25801, unlike SaveMala's Int, which gives 25800.
                    NSmpl = AasciData(NumbScans) * 32767 / 127
                    If NSmpl > 32767 Then NSmpl = 32767
                    If NSmpl < -32767 Then NSmpl = -32767
                    BbScans(NumbScans) = NSmpl
                Next NumbScans
            End If

            ' gip advances by one full padded trace, so trace m sits at element m * MaxSamples of
            ' the buffer.
            System.Array.Copy(BbScans, 0, StBbScans, gip, CType(MaxSamples, Long))
            gip = gip + MaxSamples
        Next

        ' The whole trace buffer is written in one call, starting right after the header area.
        FilePut(n2, StBbScans, 1500)

        RL = -32767
        newsmpl = 1500
        If SP_MarkerAm = 0 Then GoTo L_23

        ' The marker for trace m goes 40 bytes before that trace starts, into the zero tail of the
        ' previous trace. With 512 samples, trace 3's marker lands at byte 1500 + 3 * 1064 - 40 =
        ' 4652.
        For MaxB = 0 To Sp_Amount - 1
            XBak = MaxB
            If SaveMarkers(XBak) = 1 Then
                newsmpl = 1500 + (Sp_Samples * 2 + 40) * MaxB
                tt = newsmpl - 40
                FilePut(n2, MarkerValue, tt)

            End If
        Next

L_23:
        pbSave.Visible = False
        MsgBox("File was saved.")

        FileClose(n2)
        FileClose(n1)

        Me.Cursor = Cursors.Default
        Exit Sub
ErrorHandle:
        FileClose(n1, n2)
        MsgBox("File wasn't saved, please try again.")
        Me.Cursor = Cursors.Default
        pbSave.Visible = False
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Save runs the Save As path.
        SaveAs()
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub PaletteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectedFormTag = Me.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            Dim MyChild As PelmeLin.MainForm = CType(SelectedFormTag, PelmeLin.MainForm)
            ' The palette dialog opens only when a MainForm is active.
            dlgPalette.ShowDialog()
        End If
    End Sub

    Private Sub PartialToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectedFormTag = Me.ActiveMdiChild
        ' PartFFT is set even when no MainForm is active.
        PartFFT = True
        If TypeOf SelectedFormTag Is MainForm Then
            Dim MyChild As PelmeLin.MainForm = CType(SelectedFormTag, PelmeLin.MainForm)
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        dlgAbout.ShowDialog()
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        ' The help file is looked up in the application's startup folder.
        System.Windows.Forms.Help.ShowHelp(Me, Application.StartupPath & "\tormeno_help.chm")
    End Sub

    Private Sub HelpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        System.Windows.Forms.Help.ShowHelp(Me, Application.StartupPath & "\tormeno_help.chm")
    End Sub

    Private Sub TestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ToolStrip_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip.ItemClicked
        ' Any toolbar click turns off cursor drawing.
        DrawCursor = False

    End Sub

    Private Sub tsCoordinats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectedFormTag = Me.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            Dim MyChild As MainForm = CType(SelectedFormTag, MainForm)
        End If
    End Sub

    Private Sub WwwvelrorencomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WwwvelrorencomToolStripMenuItem.Click
        On Error GoTo ErrorHandler
        ' The menu item's text is passed to the shell as the target to open; any error is ignored.
        ShellExecute(Me.Handle.ToInt32, "open", WwwvelrorencomToolStripMenuItem.Text, Nothing, Nothing, 0)
        Exit Sub
ErrorHandler:
        Exit Sub
    End Sub

    Private Sub ToolStripButton1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        PrinterN()
    End Sub

    Private Sub PrinterN()

        ' The active child's labels are copied into PrintNu. GetGlobalSettings runs before
        ' GetSettingsPrinter, so the printer form reads current settings.
        SelectedFormTag = Me.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            Dim MyChild As MainForm = CType(SelectedFormTag, MainForm)
            PrintNu.lblSamp.Text = MyChild.lblSampl.Text
            PrintNu.lblMaxBy.Text = MyChild.lblMaxB_y.Text
            ScansBscan = MyChild.lblScansBscan.Text
            MyChild.GetGlobalSettings()
            PrintNu.lblDrawGPS_Markers.Text = MyChild.lblDrawGPS_Markers.Text
            PrintNu.GetSettingsPrinter()
        End If
    End Sub

    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        PrinterN()

    End Sub


    Private Sub FileInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileInfo.Click
        ' The handler label sits at the end, so any error simply ends the method without a
        ' message.
        On Error GoTo ErrorHandler
        SelectedFormTag = Me.ActiveMdiChild
        If TypeOf SelectedFormTag Is MainForm Then
            Dim MyChild As MainForm = CType(SelectedFormTag, MainForm)
            MyChild.GetGlobalSettings()
            dlgFileInfo.ShowDialog()

        End If
ErrorHandler:
    End Sub

    Private Sub btMscan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMscan.Click
        SelectedFormTag = Me.ActiveMdiChild
        ' GSet follows the button: checking it sets 0, unchecking sets 1, and either way the
        ' active child's rulers are redrawn.
        If Not btMscan.Checked Then
            GSet = 0
            If TypeOf SelectedFormTag Is MainForm Then
                Dim MyChild As MainForm = CType(SelectedFormTag, MainForm)
                MyChild.UpdateRulers()
            End If
            btMscan.Checked = True
        Else
            If btMscan.Checked Then
                btMscan.Checked = False
                GSet = 1
                If TypeOf SelectedFormTag Is MainForm Then
                    Dim MyChild As MainForm = CType(SelectedFormTag, MainForm)
                    MyChild.UpdateRulers()
                End If
            End If
        End If
    End Sub

    Private Sub RG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RG.Click
        ' The dialog is disposed as soon as it closes.
        Registr.ShowDialog()
        Registr.Dispose()
    End Sub

End Class
