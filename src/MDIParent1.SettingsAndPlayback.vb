' Keeps palette and background names in the "Gen" section of an INI file, drives B-scan playback
' in the active MainForm child, switches its view mode, reopens recent files and saves to other
' survey formats. Almost all shared state lives in PublicSettings and CleanFile; this class holds
' only DA_size and PathFile. The play buttons set a step size, disable the other navigation
' buttons and call MoveBscanFram or MoveBscanBack. Those loops move the child's HS scrollbar a
' view at a time and call HS_Change, pumping messages with DoEvents so that a Stop click can end
' them. SaveAs sets PathFile before calling the writer that matches the chosen extension.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Element count for ToBmpArray: samples per scan times scans per view. For example, 512
    ''' samples times 500 scans gives 256000; ReDim to that upper bound then allocates 256001
    ''' elements.
    ''' </summary>
    Private DA_size As Integer

#Region "NewINI"
    ''' <summary>
    ''' Sets fixed start values for the view flags and then loads the ten name keys that SaveToINI
    ''' writes. Because both methods use the same section and keys, a save followed by a read
    ''' restores the same names.
    ''' </summary>
    Public Sub ReadINI()
        Dim path As String
        Dim Section As String
        Dim key As String
        Dim ReturnValue As String
        path = PublicSettings.INIDirectory
        Section = "Gen"
        PublicSettings.OExt = 1
        ' ScansBscan is also the step each playback loop moves per pass, so changing it changes
        ' both the view width and the playback speed.
        PublicSettings.ScansBscan = 500     'scanns to view and play
        PublicSettings.ShowAscan = 0        'Will view grafic A or not
        PublicSettings.LSet = 1             'Rulers set to the left or right View
        PublicSettings.RSet = 0
        PublicSettings.GSet = 1
        PublicSettings.ShowL = 0            'Show Left Ruller
        PublicSettings.ShowR = 0
        PublicSettings.ShowG = 0
        PublicSettings.SL_l = 0
        key = "PaN"
        ReturnValue = ""
        ' Each key is read from section Gen of the file at INIDirectory, and the result is stored
        ' straight into PublicSettings.
        PublicSettings.PaN = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal1N"
        ReturnValue = ""
        PublicSettings.Pal1N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal2N"
        ReturnValue = ""
        PublicSettings.Pal2N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal3N"
        ReturnValue = ""
        PublicSettings.Pal3N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal4N"
        ReturnValue = ""
        PublicSettings.Pal4N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal5N"
        ReturnValue = ""
        PublicSettings.Pal5N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal6N"
        ReturnValue = ""
        PublicSettings.Pal6N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal7N"
        ReturnValue = ""
        PublicSettings.Pal7N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Pal8N"
        ReturnValue = ""
        PublicSettings.Pal8N = Ini.GetFromINI(Section, key, ReturnValue, path)
        key = "Bg"
        ReturnValue = ""
        PublicSettings.Bg = Ini.GetFromINI(Section, key, ReturnValue, path)
    End Sub
    ''' <summary>
    ''' Writes the current PublicSettings names back under the same ten keys that ReadINI loads.
    ''' Results from AddToINI are assigned but never checked.
    ''' </summary>
    Public Sub SaveToINI()
        Dim path As String
        Dim Section As String
        Dim key As String
        Dim ReturnValue As String
        Dim aa As String
        path = PublicSettings.INIDirectory
        Section = "Gen"
        key = "PaN"
        aa = PublicSettings.PaN
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal1N"
        aa = PublicSettings.Pal1N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal2N"
        aa = PublicSettings.Pal2N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal3N"
        aa = PublicSettings.Pal3N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal4N"
        aa = PublicSettings.Pal4N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal5N"
        aa = PublicSettings.Pal5N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal6N"
        aa = PublicSettings.Pal6N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal7N"
        aa = PublicSettings.Pal7N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Pal8N"
        aa = PublicSettings.Pal8N
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
        key = "Bg"
        aa = PublicSettings.Bg
        ReturnValue = Ini.AddToINI(Section, key, aa, path)
    End Sub
#End Region


    ''' <summary>
    ''' Starts forward playback at the normal step. It only runs when the active MDI child is a
    ''' MainForm.
    ''' </summary>
    Private Sub tbFramG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFramG.Click
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            Dim MyActiveForm As MainForm

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            PublicSettings.StepToMove = PublicSettings.NormalMove

            ' With Option Strict Off, the label text converts to a number implicitly. For example,
            ' 2000 scans with a 500-scan view gives SpAmMove = 1500.
            PublicSettings.Sp_Amount = MyActiveForm.lblAmScans.Text
            PublicSettings.SpAmMove = PublicSettings.Sp_Amount - PublicSettings.ScansBscan
            ' The other navigation buttons stay disabled while the loop runs, and only Stop stays
            ' usable. MoveBscanFram re-enables them when it exits.
            tbBackG.Enabled = False
            tbFramG.Enabled = False
            btnFastBackG.Enabled = False
            btnFastEndG.Enabled = False
            btnFirstG.Enabled = False
            btnLastG.Enabled = False
            tbStopG.Enabled = True
            ' This call does not return until the playback loop ends, because of a Stop click or
            ' reaching HS.Maximum.
            MoveBscanFram()
        End If
    End Sub
    ''' <summary>
    ''' Backward counterpart of tbFramG_Click: it uses the normal step and blocks inside
    ''' MoveBscanBack until the loop stops.
    ''' </summary>
    Private Sub tbBackG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbBackG.Click
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
            Dim MyActiveForm As MainForm

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)
            PublicSettings.StepToMove = PublicSettings.NormalMove
            tbBackG.Enabled = False
            tbFramG.Enabled = False
            btnFastBackG.Enabled = False
            btnFastEndG.Enabled = False
            btnFirstG.Enabled = False
            btnLastG.Enabled = False
            tbStopG.Enabled = True
            MoveBscanBack()
        End If
    End Sub
    ''' <summary>
    ''' Runs inside a playback loop's DoEvents call. Setting StopScralling makes that loop exit at
    ''' its next check, and the buttons are re-enabled here as well as after the loop.
    ''' </summary>
    Private Sub tbStopG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbStopG.Click
        PublicSettings.ScrollBscan = False
        PublicSettings.StopScralling = True
        tbBackG.Enabled = True
        btnFastBackG.Enabled = True
        btnFastEndG.Enabled = True
        tbFramG.Enabled = True
        btnFirstG.Enabled = True
        btnLastG.Enabled = True
        PublicSettings.WiggleScrolling = False
    End Sub
    ''' <summary>
    ''' Fast forward differs from normal playback only in StepToMove, which sizes BscanArray. The
    ''' loop itself still advances by ScansBscan per pass.
    ''' </summary>
    Private Sub btnFastEndG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFastEndG.Click
        Dim MyActiveForm As MainForm

        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)
            PublicSettings.ScrollBscan = True

            PublicSettings.StepToMove = PublicSettings.FastAmountScans

            tbBackG.Enabled = False
            tbFramG.Enabled = False
            btnFastBackG.Enabled = False
            btnFastEndG.Enabled = False
            btnFirstG.Enabled = False
            btnLastG.Enabled = False
            tbStopG.Enabled = True
            MoveBscanFram()
            ' Reached only after MoveBscanFram has returned, so ScrollBscan stays True for the
            ' whole run.
            PublicSettings.ScrollBscan = False
        End If

    End Sub

    ''' <summary>
    ''' Fast backward uses the fast step and otherwise behaves like tbBackG_Click.
    ''' </summary>
    Private Sub btnFastBackG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFastBackG.Click
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            Dim MyActiveForm As MainForm

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            PublicSettings.StepToMove = PublicSettings.FastAmountScans

            tbBackG.Enabled = False
            tbFramG.Enabled = False
            btnFastBackG.Enabled = False
            btnFastEndG.Enabled = False
            btnFirstG.Enabled = False
            btnLastG.Enabled = False
            tbStopG.Enabled = True
            MoveBscanBack()
        End If
    End Sub
    ''' <summary>
    ''' Steps the view back by ScansBscan per pass until HS.Minimum is reached or Stop is pressed.
    ''' It uses the Sp_Samples value already in PublicSettings and does not re-read it from the
    ''' form.
    ''' </summary>
    Private Sub MoveBscanBack()
        Dim ActiveForm As Form = Me.ActiveMdiChild

        PublicSettings.StopScralling = False

        If (Not ActiveForm Is Nothing) Then

            If TypeOf Me.ActiveMdiChild Is MainForm Then
                Dim MyActiveForm As MainForm

                MyActiveForm = CType(Me.ActiveMdiChild, MainForm)

                PublicSettings.MyTmpFile = MyActiveForm.lblTempF.Text
                ' The label text is compared as a number. Any value other than 0 or 1 leaves
                ' BscWigg at its previous value, and playback runs only when BscWigg is 0.
                If MyActiveForm.lblWigg.Text = 0 Then PublicSettings.BscWigg = 0
                If MyActiveForm.lblWigg.Text = 1 Then PublicSettings.BscWigg = 1
                If PublicSettings.BscWigg = 0 Then
                    PublicSettings.ScrollBscan = True
                    PublicSettings.Moving_HS = MyActiveForm.HS.Value - PublicSettings.ScansBscan
                    MyActiveForm.lblPlayBack.Text = 1
                    PublicSettings.StopScralling = False
                    ' Upper bound for BscanArray, so ReDim gives exactly StepToMove times
                    ' Sp_Samples elements. For example, 10 times 512 gives bound 5119 and 5120
                    ' elements.
                    PublicSettings.StepSAmp = (PublicSettings.StepToMove * PublicSettings.Sp_Samples) - 1
                    DA_size = PublicSettings.Sp_Samples * PublicSettings.ScansBscan   'viewer's GenDelY
                    ReDim PublicSettings.ToBmpArray(DA_size)
                    ReDim PublicSettings.BscanArray(PublicSettings.StepSAmp)

                    ' Trace with HS.Value 1200, ScansBscan 500 and Minimum 0: the view is drawn at
                    ' 700 and then 200. The next value is -300, which is clamped to 0 and drawn
                    ' once more before the loop exits.
                    While PublicSettings.StopScralling = False

                        ' Lets the Stop button's click run during this loop. Without it,
                        ' StopScralling could never change and the loop would only end at the
                        ' minimum.
                        Application.DoEvents()

                        ' Clamping before the scrollbar is set keeps HS.Value within range. The
                        ' flag lets this last clamped position be drawn before the loop exits.
                        If PublicSettings.Moving_HS < MyActiveForm.HS.Minimum Then
                            PublicSettings.Moving_HS = MyActiveForm.HS.Minimum
                            PublicSettings.StopScralling = True
                        End If

                        MyActiveForm.HS.Value = PublicSettings.Moving_HS

                        ' The new position is applied through the form's HS_Change, called
                        ' directly after the Value has been set.
                        MyActiveForm.HS_Change()

                        PublicSettings.Moving_HS = MyActiveForm.HS.Value - PublicSettings.ScansBscan
                    End While

                    PublicSettings.ScrollBscan = False
                    tbBackG.Enabled = True
                    btnFastBackG.Enabled = True
                    btnFastEndG.Enabled = True
                    tbFramG.Enabled = True
                    btnFirstG.Enabled = True
                    btnLastG.Enabled = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Jumps to the first position: the scrollbar is set to Minimum and the form rebuilds its view
    ''' with CreatBscan_Array. Here BscanArray is sized for a whole view (DA_size), not for one
    ''' step.
    ''' </summary>
    Private Sub btnFirstG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirstG.Click
        Dim ActiveForm As Form = Me.ActiveMdiChild
        If TypeOf Me.ActiveMdiChild Is MainForm Then
            Dim MyActiveForm As MainForm
            MyActiveForm = Me.ActiveMdiChild
            If MyActiveForm.lblWigg.Text = 0 Then PublicSettings.BscWigg = 0
            If MyActiveForm.lblWigg.Text = 1 Then PublicSettings.BscWigg = 1
            If PublicSettings.BscWigg = 0 Then
                PublicSettings.ScrollBscan = True
                MyActiveForm.HS.Value = MyActiveForm.HS.Minimum
                DA_size = PublicSettings.Sp_Samples * PublicSettings.ScansBscan 'viewer's GenDelY
                ' Moving_HS is set to one view ahead of the start, matching where forward playback
                ' would move next.
                PublicSettings.Moving_HS = PublicSettings.ScansBscan
                ReDim PublicSettings.BscanArray(DA_size)      'viewer's GenDelY
                MyActiveForm.CreatBscan_Array()
                PublicSettings.ScrollBscan = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Forward playback loop. It re-reads the sample count and temp-file name from the active form,
    ''' then advances HS by ScansBscan per pass until Maximum or Stop.
    ''' </summary>
    Private Sub MoveBscanFram()
        Dim MyActiveForm As MainForm

        PublicSettings.StopScralling = False

        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            PublicSettings.Sp_Samples = CLng(MyActiveForm.lblSampl.Text)
            PublicSettings.MyTmpFile = MyActiveForm.lblTempF.Text

            If MyActiveForm.lblWigg.Text = 0 Then PublicSettings.BscWigg = 0
            If MyActiveForm.lblWigg.Text = 1 Then PublicSettings.BscWigg = 1

            If PublicSettings.BscWigg = 0 Then
                PublicSettings.ScrollBscan = True
                If PublicSettings.MovingBack Then
                    PublicSettings.Moving_HS = PublicSettings.Moving_HS + (PublicSettings.ScansBscan - 1)
                End If

                ' This assignment sets the real starting target, one view beyond the current
                ' scrollbar position, and replaces any value from the MovingBack branch above.
                PublicSettings.Moving_HS = PublicSettings.ScansBscan + MyActiveForm.HS.Value
                PublicSettings.StepSAmp = (PublicSettings.StepToMove * PublicSettings.Sp_Samples) - 1
                DA_size = PublicSettings.Sp_Samples * PublicSettings.ScansBscan   'viewer's GenDelY
                ReDim PublicSettings.ToBmpArray(DA_size)

                ReDim PublicSettings.BscanArray(PublicSettings.StepSAmp)      'viewer's GenDelY

                MyActiveForm.lblPlayBack.Text = 0
                ' Trace with HS.Value 0, ScansBscan 500 and Maximum 1800: the view is drawn at
                ' 500, 1000 and 1500. The target 2000 is clamped to 1800, drawn, and then the loop
                ' exits.
                While PublicSettings.StopScralling = False
                    Application.DoEvents()
                    If PublicSettings.Moving_HS > MyActiveForm.HS.Maximum Then
                        PublicSettings.Moving_HS = MyActiveForm.HS.Maximum
                        PublicSettings.StopScralling = True
                    End If

                    MyActiveForm.HS.Value = PublicSettings.Moving_HS
                    MyActiveForm.HS_Change()
                    PublicSettings.Moving_HS = PublicSettings.ScansBscan + MyActiveForm.HS.Value
                End While

                ' Leaves StopScralling True so that later checks see playback as ended, whichever
                ' way the loop exited.
                PublicSettings.StopScralling = True
                tbBackG.Enabled = True
                btnFastBackG.Enabled = True
                btnFastEndG.Enabled = True
                tbFramG.Enabled = True
                btnFirstG.Enabled = True
                btnLastG.Enabled = True
                PublicSettings.ScrollBscan = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Jumps to the end by handing off to the form's EndFile, and only in B-scan mode (BscWigg 0).
    ''' </summary>
    Private Sub btnLastG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLastG.Click
        Dim ActiveForm As Form = Me.ActiveMdiChild
        If TypeOf Me.ActiveMdiChild Is MainForm Then
            Dim MyActiveForm As MainForm
            MyActiveForm = Me.ActiveMdiChild
            If MyActiveForm.lblWigg.Text = 0 Then PublicSettings.BscWigg = 0
            If MyActiveForm.lblWigg.Text = 1 Then PublicSettings.BscWigg = 1
            If PublicSettings.BscWigg = 0 Then
                MyActiveForm.EndFile()
            End If
        End If
    End Sub

    Private Sub mnuBscOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Switches the active view to combined B-scan and A-scan display.
    ''' </summary>
    Private Sub mnuBAscan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowB_AScans()
    End Sub
    Private Sub mnuWiggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Sets the global flags first so that ChangeView sees B-scan only mode. The icon is then
    ''' loaded from the application folder to mark the mode on the child window.
    ''' </summary>
    Private Sub ShowOnlyBscan()
        PublicSettings.BscWigg = 0
        PublicSettings.ShowAscan = 0
        Dim ActiveForm As Form = Me.ActiveMdiChild
        If TypeOf Me.ActiveMdiChild Is MainForm Then
            Dim MyActiveForm As MainForm
            MyActiveForm = Me.ActiveMdiChild
            MyActiveForm.lblWigg.Text = "0"
            MyActiveForm.ChangeView()
            Dim file As String = PublicSettings.AppFPath & "\TormeNo\B.ico"
            MyActiveForm.Icon = New System.Drawing.Icon(file)
        End If
    End Sub
    ''' <summary>
    ''' Same as ShowOnlyBscan but with ShowAscan 1. Here the icon is set before ChangeView rather
    ''' than after.
    ''' </summary>
    Private Sub ShowB_AScans()
        PublicSettings.BscWigg = 0
        PublicSettings.ShowAscan = 1
        Dim MyActiveForm As MainForm
        Dim ActiveForm As Form = Me.ActiveMdiChild
        If TypeOf Me.ActiveMdiChild Is MainForm Then
            MyActiveForm = Me.ActiveMdiChild
            MyActiveForm.lblWigg.Text = "0"
            Dim file As String = PublicSettings.AppFPath & "\TormeNo\AB.ico"
            MyActiveForm.Icon = New System.Drawing.Icon(file)
            MyActiveForm.ChangeView()
        End If
    End Sub

    ''' <summary>
    ''' Resets display and colour settings to fixed values; these differ from ReadINI's start values
    ''' (600 scans per view rather than 500). Only the active MainForm is redrawn through
    ''' ChangeView; other children pick the values up only when they next read PublicSettings.
    ''' </summary>
    Private Sub DefaultSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PublicSettings.ScansBscan = 600
        PublicSettings.ShowAscan = 1
        PublicSettings.AmWig = 50
        PublicSettings.BscWigg = 0      'Will go to the movements. Scroll or wiggle
        PublicSettings.Un_dp = 0
        PublicSettings.useRed = 0
        PublicSettings.useGreen = 0
        PublicSettings.useBlue = 0
        PublicSettings.LSet = 0     'Rulers set to the left or right View
        PublicSettings.RSet = 1
        PublicSettings.GSet = 1
        PublicSettings.ShowL = 0        'Show Left Ruller
        PublicSettings.ShowR = 0
        PublicSettings.ShowG = 1
        PublicSettings.SL_l = 0
        Dim ActiveForm As Form = Me.ActiveMdiChild
        If TypeOf Me.ActiveMdiChild Is MainForm Then
            Dim MyActiveForm As MainForm
            MyActiveForm = Me.ActiveMdiChild
            MyActiveForm.ChangeView()
        End If
    End Sub
    ''' <summary>
    ''' Opens the palette dialog modally, and only while a MainForm child is active.
    ''' </summary>
    Private Sub btnPalette_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPalette.Click
        Dim MyActiveForm As MainForm

        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)
            dlgPalette.ShowDialog()

        End If
    End Sub
    ''' <summary>
    ''' The status label is made visible on every call, but its text changes only when MousePoint is
    ''' True. Otherwise the last shown trace, time and distance stay in place.
    ''' </summary>
    Public Sub UpdateStatusBar()

        tstTraceNr.Visible = True
        If PublicSettings.MousePoint = True Then
            tstTraceNr.Text = "Trace Nr " & PublicSettings.ShowPositionTrace & _
                              "  ,Time(nS) " & PublicSettings.PointedTime.ToString & " ,Distance " & PublicSettings.ShowPositionDistance

        End If
    End Sub

    ''' <summary>
    ''' Opens the first recent-file entry. Index 0 selects the same slot in RecentFile,
    ''' RecentFile_Path and Rs_Array.
    ''' </summary>
    Private Sub mnuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PublicSettings.OpenResFile = PublicSettings.RecentFile(0)
        PublicSettings.OpenResFile_Path = PublicSettings.RecentFile_Path(0)
        PublicSettings.Rs_s = PublicSettings.Rs_Array(0)

        Dim pathString As String = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenResFile_Path)
        ' Only the parent directory is checked, not the file itself. When the directory is
        ' missing, control falls through to the message below.
        If System.IO.Directory.Exists(pathString) = False Then
        Else
            ' On success the method exits here, so the message and re-enable steps below run only
            ' when the directory is missing.
            OpenRecentFile()
            Exit Sub
        End If
        Me.Cursor = Cursors.Default
        MsgBox("Can't finde selected file", MsgBoxStyle.Information, "PelmeLin® Viewer")
        MenuStrip.Enabled = True
        ToolStrip.Enabled = True
    End Sub

    ''' <summary>
    ''' Same as mnuFile1_Click for slot 1, except that any runtime error also jumps to the message
    ''' and re-enable steps.
    ''' </summary>
    Private Sub mnuFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo ErrHandler
        PublicSettings.OpenResFile = PublicSettings.RecentFile(1)
        PublicSettings.OpenResFile_Path = PublicSettings.RecentFile_Path(1)
        PublicSettings.Rs_s = PublicSettings.Rs_Array(1)
        Dim pathString As String = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenResFile_Path)
        If System.IO.Directory.Exists(pathString) = False Then
        Else
            OpenRecentFile()
            Exit Sub
        End If
' Reached both by falling through when the directory is missing and by On Error, so it restores
' the cursor and the menu and tool strips in either case.
ErrHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Can't finde selected file", MsgBoxStyle.Information, "PelmeLin® Viewer")
        MenuStrip.Enabled = True
        ToolStrip.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow for recent slot 2.
    ''' </summary>
    Private Sub mnuFile3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo ErrHandler
        PublicSettings.OpenResFile = PublicSettings.RecentFile(2)
        PublicSettings.OpenResFile_Path = PublicSettings.RecentFile_Path(2)
        PublicSettings.Rs_s = PublicSettings.Rs_Array(2)

        Dim pathString As String = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenResFile_Path)
        If System.IO.Directory.Exists(pathString) = False Then
        Else
            OpenRecentFile()
            Exit Sub
        End If
ErrHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Can't finde selected file", MsgBoxStyle.Information, "PelmeLin® Viewer")
        MenuStrip.Enabled = True
        ToolStrip.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow for recent slot 3.
    ''' </summary>
    Private Sub mnuFile4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo ErrHandler
        PublicSettings.OpenResFile = PublicSettings.RecentFile(3)
        PublicSettings.OpenResFile_Path = PublicSettings.RecentFile_Path(3)
        PublicSettings.Rs_s = PublicSettings.Rs_Array(3)

        Dim pathString As String = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenResFile_Path)
        If System.IO.Directory.Exists(pathString) = False Then
        Else
            OpenRecentFile()
            Exit Sub
        End If
ErrHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Can't finde selected file", MsgBoxStyle.Information, "PelmeLin® Viewer")
        MenuStrip.Enabled = True
        ToolStrip.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets StopLoad so that a running load can see it. DoEvents then processes pending messages
    ''' before the strips are re-enabled and the progress controls hidden.
    ''' </summary>
    Private Sub tbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbStop.Click
        PublicSettings.StopLoad = True
        Application.DoEvents()
        MenuStrip.Enabled = True
        ToolStrip.Enabled = True
        PublicSettings.NotCorrupted = False
        tbStop.Visible = False
        PrBar.Visible = False
    End Sub

    Private Sub ViewMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Acts only while DoStaticCorrection is set, and clears it at the end so the block runs once
    ''' per request.
    ''' </summary>
    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MyActiveForm As MainForm
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            If CleanFile.DoStaticCorrection = True Then
                ' In a single-line If, every statement after the colon is under the condition, so
                ' the ruler is invalidated only when StCor is 1.
                If CleanFile.StCor = 1 Then CleanFile.DoCorrection = False : MyActiveForm.Ruler_Left.Invalidate()
                ' CShort converts the label text; text that does not convert raises a runtime
                ' error here.
                CleanFile.SMa = CShort(MyActiveForm.lblSma.Text)
                CleanFile.DoStaticCorrection = False
            End If

        End If


    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyActiveForm As MainForm
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild
        ' PartFFT is set even when no MainForm is active. Only the temp-file name depends on an
        ' active form.
        CleanFile.PartFFT = True
        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            PublicSettings.MyTmpFile = MyActiveForm.lblTempF.Text

        End If
    End Sub
    ''' <summary>
    ''' Target path for the save writers. SaveAs sets it just before calling CreateFileGSF, SaveDZT,
    ''' Save8BITS_DZT or SaveMala.
    ''' </summary>
    Private PathFile As String

    ''' <summary>
    ''' Copies the active form's text into CleanFile, asks for a target file and dispatches on the
    ''' lowercase extension to one writer. If the dialog returns no file name, nothing is written.
    ''' </summary>
    Private Sub SaveAs()
        Dim MyActiveForm As MainForm
        Dim Filter1 As String
        Dim Filter2 As String
        Dim Filter3 As String
        Dim FltrGRED As String
        Dim FltrMala As String
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
            MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)

            If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
                MyActiveForm = CType(PublicSettings.SelectedFormTag, MainForm)
                CleanFile.str_Text = ""
                ' The form's text is copied before the dialog opens, so the writers can read it
                ' from CleanFile.str_Text.
                CleanFile.str_Text = MyActiveForm.txtText.Text
            End If

            Filter1 = "Velroren Files(*.gsf)|*.gsf"
            Filter2 = "GSSI Files(*.dzt)|*.dzt"
            Filter3 = "GSSI 8-bit Files(*.dzt)|*.8bits_dzt"
            FltrMala = "Malå Files(*.rd3)|*.rd3"
            FltrGRED = "SensorsSoftware DT1(*dt1)|*.dt1"
            Dim openDialog1 As New SaveFileDialog()


            Dim Drive_Only As String
            ' The dialog offers four types. The writer is chosen from the extension of the
            ' returned name, not from the filter index.
            openDialog1.Filter = Filter1 & "|" & Filter2 & "|" & Filter3 & "|" & FltrMala 'made SensorGS as comment

            openDialog1.InitialDirectory = DefDir
            openDialog1.ShowDialog()
            If openDialog1.FileName <> "" Then
                Drive_Only = System.IO.Path.GetExtension(openDialog1.FileName)
                ' An existing target with one of the writers' extensions is deleted before the
                ' extension is matched below, so each writer starts with no file at that path.
                If System.IO.File.Exists(openDialog1.FileName) = True And Array.IndexOf({".gsf", ".dzt", ".8bits_dzt", ".rd3"}, LCase(Drive_Only)) >= 0 Then
                    Kill(openDialog1.FileName)
                End If

                Me.Cursor = Cursors.WaitCursor
                Me.Cursor = Cursors.Default
                If LCase(Drive_Only) = ".gsf" Then
                    PathFile = openDialog1.FileName
                    Dim OrExt As String
                    OrExt = System.IO.Path.GetExtension(PublicSettings.OpenFileName)
                    ' SP_System records the source format of the open file. The extension is
                    ' compared exactly as returned, and any other extension leaves SP_System
                    ' unchanged.
                    If OrExt = ".gsf" Then PublicSettings.SP_System = 255
                    If OrExt = ".dzt" Then PublicSettings.SP_System = 10
                    If OrExt = ".rd3" Then PublicSettings.SP_System = 11
                    If OrExt = ".dt1" Then PublicSettings.SP_System = 12
                    CreateFileGSF()
                End If
                ' The extension checks are independent Ifs, but since each compares against a
                ' different value, at most one writer runs per save.
                If LCase(Drive_Only) = ".dzt" Then
                    PathFile = openDialog1.FileName
                    SaveDZT()
                End If
                If LCase(Drive_Only) = ".8bits_dzt" Then
                    PathFile = openDialog1.FileName
                    Save8BITS_DZT()
                End If
                If LCase(Drive_Only) = ".rd3" Then
                    PathFile = openDialog1.FileName
                    SaveMala()
                End If

            End If

        End If

    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveAs()
    End Sub
End Class
