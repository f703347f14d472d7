' Hosts the child windows that display data files, turning a chosen file into a new MainForm
' window. OpenFile, for dialog picks, and OpenRecentFile, for a path already held in
' OpenResFile_Path, follow the same path: reset the per-file fields of PublicSettings, pick a
' reader module from the lowercased extension, set the file-type flags and the OExt_nu code, run
' the reader, and open a window only if NotCorrupted is still True afterwards. All state passes
' through PublicSettings and the reader modules rather than through arguments, so the order of
' these assignments matters. On load, the form refuses a second running instance, then
' StartAplicationX prepares the temp folder and path settings before ReadINI runs.
Imports System.IO
Imports Microsoft.Win32


Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    Dim DefDir As String

    Private Sub OpenRecentFile()
        ' Clears the shared per-file state before any reader runs. NotCorrupted starts True and is
        ' the only signal a reader gives to reject the file.
        TextBox1.Text = ""
        GSII.Start_text = 0
        PublicSettings.FileReadOnlyCopy = ""
        PublicSettings.MyTmpFile = ""
        PublicSettings.OpenFileName = ""
        PublicSettings.StopLoad = False
        PublicSettings.NotCorrupted = True
        ' OpenResFile_Path must already hold the full path when this is called; nothing here sets
        ' it.
        PublicSettings.FileName_noPath = My.Computer.FileSystem.GetName(PublicSettings.OpenResFile_Path)
        Dim FileExt As String

        FileExt = System.IO.Path.GetExtension(PublicSettings.OpenResFile_Path)

        ' Lets pending window messages be handled before the cursor changes and the menus are
        ' locked for the load.
        Application.DoEvents()

        Me.Cursor = Cursors.WaitCursor
        MenuStrip.Enabled = False
        ToolStrip.Enabled = False
        ' Aktivate stays False after a successful load here; only the failure branch below sets it
        ' back to True.
        PublicSettings.Aktivate = False

        ' The new count becomes the Tag of the child window created below, so it must be raised
        ' before the reader and the window run.
        PublicSettings.m_ChildFormNumber = PublicSettings.m_ChildFormNumber + 1

        ' The temp file name is recorded in a list that grows by one slot per open. For example,
        ' with TempFileIndex 0 the array is resized to length 1, the name goes into slot 0 and the
        ' index becomes 1.
        PublicSettings.MyTmpFile = My.Computer.FileSystem.GetTempFileName()
        ReDim Preserve PublicSettings.TempFilesArray(PublicSettings.TempFileIndex)
        PublicSettings.TempFilesArray(PublicSettings.TempFileIndex) = PublicSettings.MyTmpFile
        PublicSettings.TempFileIndex = PublicSettings.TempFileIndex + 1

        PublicSettings.OpenFileName = PublicSettings.OpenResFile_Path
        PublicSettings.OpenFileRealPath = PublicSettings.OpenFileName
        Dim TmpFileInf As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PublicSettings.OpenFileName)

        ' For a read-only source, a copy is made in the startup folder and its read-only flag is
        ' cleared. Readers then go through OpenFileRealPath, which points at the copy instead of
        ' the original. When the copy cannot be made, the readers read the original.
        If TmpFileInf.IsReadOnly Then
            ' The copy always uses the same name in the startup folder, and File.Copy is told to
            ' overwrite, so each read-only open replaces the previous copy.
            PublicSettings.FileReadOnlyCopy = PublicSettings.APDataPath & "\copy.sp"
            Try
                File.Copy(PublicSettings.OpenFileName, PublicSettings.FileReadOnlyCopy, True)
            Catch ex As Exception
                ' An empty name marks that no copy exists, so the next check is skipped and no
                ' deletion is tried later.
                PublicSettings.FileReadOnlyCopy = ""
            End Try

            If PublicSettings.FileReadOnlyCopy <> "" Then
                Dim Tmpfileinf2 As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PublicSettings.FileReadOnlyCopy)
                ' The copy keeps the source's read-only attribute, so it is cleared here; that
                ' also lets Kill remove the copy afterwards.
                Tmpfileinf2.IsReadOnly = False
                PublicSettings.OpenFileRealPath = PublicSettings.FileReadOnlyCopy
            End If
        End If

        ''' Read GSII files
        If LCase(FileExt) = ".gsf" Then
            ' Each branch sets one type flag True, clears the others and stores a type code from 0
            ' to 6 in OExt_nu before the reader is called, so later code can tell which format was
            ' loaded. Because the extension is lowercased first, ".GSF" matches as well.
            PublicSettings.IsGaia_File = True
            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = False
            PublicSettings.OExt_nu = 0
            VelrorenFiles.Read_gsf_Files()

        End If

        ' GetExtension returns the whole extension, so ".dt" and ".dt1" never match each other's
        ' branch.
        If LCase(FileExt) = ".dzt" Then
            PublicSettings.IsDzt_File = True
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = False
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 1
            GSII.Read_dzt_Files()

        End If

        ''' Read Mala files
        If LCase(FileExt) = ".rd3" Then
            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = True
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = False
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 2
            Mala.Read_mala_files()

        End If

        '''  Read Segy files
        If LCase(FileExt) = ".sgy" Then
            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = True
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = False
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 3
            Call SEG.OpenRadsys()
        End If

        '''  Read desity seg2 files
        If LCase(FileExt) = ".sg2" Then
            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = True
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = False
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 4

        End If

        'Read Sensors&Software Files
        If LCase(FileExt) = ".dt1" Then

            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = True
            PublicSettings.IsIDS_File = False
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 5
            Call SensorsSoftword.Read_SS_files()

        End If

        'Read IDS Files

        If LCase(FileExt) = ".dt" Then

            PublicSettings.IsDzt_File = False
            PublicSettings.IsMala_File = False
            PublicSettings.IsSegy_File = False
            PublicSettings.IsSeg2_File = False
            PublicSettings.IsSensors_File = False
            PublicSettings.IsIDS_File = True
            PublicSettings.IsGaia_File = False
            PublicSettings.OExt_nu = 6
            Call IDS.Read_IDS_files()
        End If

        ' Reaching this point means no reader rejected the file. The window is created only after
        ' the reader has filled the shared state.
        If PublicSettings.NotCorrupted = True Then

            PublicSettings.AktivForm = New MainForm

            ' Set the Parent Form of the Child window.
            PublicSettings.AktivForm.MdiParent = Me

            PublicSettings.AktivForm.Tag = PublicSettings.m_ChildFormNumber
            PublicSettings.AktivForm.Text = My.Computer.FileSystem.GetName(PublicSettings.OpenFileName)
            PublicSettings.AktivForm.Show()

            ' The read-only copy is deleted only once the reader has finished with it and the
            ' window is shown.
            If PublicSettings.FileReadOnlyCopy <> "" Then
                Kill(PublicSettings.FileReadOnlyCopy)
            End If

            MenuStrip.Enabled = True
            ToolStrip.Enabled = True

        End If

        ' A rejected file gets no window; the menus are unlocked again so the user can carry on.
        If PublicSettings.NotCorrupted = False Then

            PublicSettings.Aktivate = True
            MenuStrip.Enabled = True
            ToolStrip.Enabled = True

        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Bound to both the toolbar button and the menu item. Unlike OpenRecentFile, it can load
    ''' several selected files in one pass, each into its own window.
    ''' </summary>
    Private Sub OpenFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click, OpenToolStripMenuItem.Click
        tstTraceNr.Text = ""
        SpAm.Text = ""
        MaAm.Text = ""
        FileNa.Text = ""
        ' Leaves the marker array with a single element before new files are read.
        ReDim VelrorenFiles.TrMarker(0)

        Dim FileExt As String
        Dim gsf_ftring As String
        Dim dzt_ftring As String
        Dim rd3_ftring As String
        Dim dt1_ftring As String
        Dim sgy_string As String
        Dim segy_string As String

        ' Each string is a description and a pattern joined by "|", so joining them with "|" gives
        ' the alternating pairs a file filter expects.
        gsf_ftring = "Velroren Files(*.gsf)|*.gsf"
        dzt_ftring = "GSSI Files(*.dzt)|*.dzt"
        rd3_ftring = "Malå Files(*.rd3)|*.rd3"
        dt1_ftring = "SensorsSoftware DT1(*dt1)|*.dt1"
        sgy_string = "Segy Files(*sgy)|*.sgy"
        segy_string = "Segy Files(*segy)|*.segy"

        TextBox1.Text = ""

        GSII.Start_text = 0
        PublicSettings.StopLoad = False
        PublicSettings.NotCorrupted = True

        ' OExt decides which file type comes first in the filter. For example, OExt = 2 puts the
        ' .rd3 pair ahead of all the others. Other values leave the filter as it was.
        If PublicSettings.OExt = 0 Then
            OP.Filter = gsf_ftring & "|" & dzt_ftring & "|" & rd3_ftring & "|" & dt1_ftring & "|" & sgy_string & "|" & segy_string
        End If
        If PublicSettings.OExt = 1 Then
            OP.Filter = dzt_ftring & "|" & gsf_ftring & "|" & rd3_ftring & "|" & dt1_ftring & "|" & sgy_string & "|" & segy_string
        End If

        If PublicSettings.OExt = 2 Then
            OP.Filter = rd3_ftring & "|" & gsf_ftring & "|" & dzt_ftring & "|" & dt1_ftring & "|" & sgy_string & "|" & segy_string
        End If

        If PublicSettings.OExt = 5 Then
            OP.Filter = dt1_ftring & "|" & gsf_ftring & "|" & dzt_ftring & "|" & rd3_ftring & "|" & sgy_string & "|" & segy_string
        End If

        If PublicSettings.OExt = 6 Then
            OP.Filter = sgy_string & "|" & segy_string & "|" & dzt_ftring & "|" & rd3_ftring & "|" & dt1_ftring & "|" & gsf_ftring
        End If

        If PublicSettings.OExt = 7 Then
            OP.Filter = segy_string & "|" & sgy_string & "|" & dzt_ftring & "|" & rd3_ftring & "|" & dt1_ftring & "|" & gsf_ftring
        End If

        OP.FileName = ""
        OP.Multiselect = True
        If OP.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' OpeningFile stays True for the whole selection and is reset once all files have been
            ' handled.
            PublicSettings.OpeningFile = True
            For Each ResultFile As String In OP.FileNames
                ' Size, sample and range fields are zeroed for each file, so values from the
                ' previous file cannot carry over into the next one's reader.
                PublicSettings.FileReadOnlyCopy = ""
                PublicSettings.MyTmpFile = ""
                PublicSettings.OpenFileName = ""
                PublicSettings.Sp_Size = 0
                PublicSettings.Sp_Samples = 0
                PublicSettings.Sp_bits = 0
                PublicSettings.Sp_Amount = 0
                PublicSettings.MaxB_y = 0
                PublicSettings.min_y = 0
                PublicSettings.Time_Range = 0
                ' Each file starts uncorrupted unless Stop has ended the whole selection.
                If Not PublicSettings.StopLoad Then PublicSettings.NotCorrupted = True
                ' DoEvents lets pending input, such as a click on the newly shown Stop button, be
                ' handled between files.
                tbStop.Visible = True
                Application.DoEvents()

                Me.Cursor = Cursors.WaitCursor
                MenuStrip.Enabled = False
                ToolStrip.Enabled = False
                PublicSettings.Aktivate = False

                ' Caps open windows at four. For example, with four windows open, 4 + 1 > 4 shows
                ' the message and Exit Sub skips every file left in the selection.
                If PublicSettings.m_ChildFormNumber + 1 > 4 Then

                    MsgBox("The amount of simultaneously opened windows for PelmeLin viewer has been reached. " & vbCrLf & "Close one or more windows to load a new file." & Chr(10) & Chr(13) & "Contact Velroren AB for the standard version without these limitations", MsgBoxStyle.Critical, "PelmeLin® Viewer")
                    MenuStrip.Enabled = True
                    ToolStrip.Enabled = True
                    Me.Cursor = Cursors.Default
                    Exit Sub

                End If

                PublicSettings.m_ChildFormNumber = PublicSettings.m_ChildFormNumber + 1

                PublicSettings.MyTmpFile = My.Computer.FileSystem.GetTempFileName()

                Dim str1 As String
                str1 = ResultFile
                FileExt = System.IO.Path.GetExtension(ResultFile)

                PublicSettings.OpenFileName = ResultFile
                PublicSettings.OpenFileRealPath = PublicSettings.OpenFileName
                ' Keeps the folder of the current file. For example, C:\data\a.dzt gives C:\data.
                PublicSettings.LastPath = My.Computer.FileSystem.GetParentPath(PublicSettings.OpenFileRealPath)
                Dim TmpFileInf As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PublicSettings.OpenFileName)

                ''' Read GSII files
                If LCase(FileExt) = ".gsf" Then
                    PublicSettings.IsGSF_File = True
                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = False
                    PublicSettings.OExt_nu = 0
                    VelrorenFiles.Read_gsf_Files()

                End If

                If LCase(FileExt) = ".dzt" Then
                    PublicSettings.IsDzt_File = True
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = False
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 1
                    GSII.Read_dzt_Files()

                End If

                ''' Read Mala files
                If LCase(FileExt) = ".rd3" Then
                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = True
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = False
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 2
                    Mala.Read_mala_files()

                End If

                ''' Read Segy files
                If LCase(FileExt) = ".sgy" Or LCase(FileExt) = ".segy" Then
                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = True
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = False
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 3
                    Call SEG.OpenSEGY_File()
                End If

                ''' Read desity seg2 file
                If LCase(FileExt) = ".sg2" Then
                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = True
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = False
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 4

                End If

                'Read Sensors&Software Files
                If LCase(FileExt) = ".dt1" Then

                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = True
                    PublicSettings.IsIDS_File = False
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 5
                    Call SensorsSoftword.Read_SS_files()
                End If

                'Read IDS Files

                If LCase(FileExt) = ".dt" Then

                    PublicSettings.IsDzt_File = False
                    PublicSettings.IsMala_File = False
                    PublicSettings.IsSegy_File = False
                    PublicSettings.IsSeg2_File = False
                    PublicSettings.IsSensors_File = False
                    PublicSettings.IsIDS_File = True
                    PublicSettings.IsGSF_File = False
                    PublicSettings.OExt_nu = 6
                    Call IDS.Read_IDS_files()
                End If

                ' A file that a reader rejects clears NotCorrupted; the next file of the selection
                ' starts with it set again, unless Stop was pressed.
                If PublicSettings.NotCorrupted = True Then
                    PublicSettings.AktivForm = New MainForm

                    ' Set the Parent Form of the Child window.
                    PublicSettings.AktivForm.MdiParent = Me

                    ' The window's Tag is the count as it stood after this file's increment.
                    PublicSettings.AktivForm.Tag = PublicSettings.m_ChildFormNumber
                    PublicSettings.AktivForm.Text = My.Computer.FileSystem.GetName(PublicSettings.OpenFileName)
                    PublicSettings.AktivForm.Show()

                    If PublicSettings.FileReadOnlyCopy <> "" Then
                        Kill(PublicSettings.FileReadOnlyCopy)
                    End If

                    MenuStrip.Enabled = True
                    ToolStrip.Enabled = True

                Else
                    PublicSettings.m_ChildFormNumber = PublicSettings.m_ChildFormNumber - 1 ' no window: its slot is given back
                End If


            Next
        End If


        ' After the loop this reflects only the last file handled. If the dialog was cancelled, it
        ' is still True from the reset above, so this block is skipped.
        If PublicSettings.NotCorrupted = False Then
            PublicSettings.Aktivate = True
            MenuStrip.Enabled = True
            ToolStrip.Enabled = True
            SpAm.Text = ""
            MaAm.Text = ""
            FileNa.Text = ""
            Application.DoEvents()
        End If
        ' Runs whether or not any file was opened, and even when the dialog was cancelled.
        btnPalette.Enabled = True
        PublicSettings.OpeningFile = False
        Me.Cursor = Cursors.Default
        tbStop.Visible = False

    End Sub 'End open file


    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SaveFileDialog1 As New SaveFileDialog()
        Dim fileToOpen As String

        SaveFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        SaveFileDialog1.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"

        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            fileToOpen = SaveFileDialog1.FileName

        End If

    End Sub


    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Settings are written before the exit request so that they persist to the next start.
        SaveToINI()
        Application.Exit()
    End Sub

    Private Sub CutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        ' After the layout, the active child is stored in SelectedFormTag. The TypeOf test is
        ' False both for Nothing, when no child is open, and for children of other types, so
        ' AktivateMe runs only on a MainForm.
        LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
        PublicSettings.SelectedFormTag = ActiveMdiChild
        If TypeOf (PublicSettings.SelectedFormTag) Is PelmeLin.MainForm Then
            Dim frm As MainForm = DirectCast(PublicSettings.SelectedFormTag, MainForm)
            frm.AktivateMe()
        End If
    End Sub

    Private Sub TileVerticleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileVerticalToolStripMenuItem.Click
        LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
        PublicSettings.SelectedFormTag = ActiveMdiChild
        If TypeOf (PublicSettings.SelectedFormTag) Is PelmeLin.MainForm Then
            Dim frm As MainForm = DirectCast(PublicSettings.SelectedFormTag, MainForm)
            frm.AktivateMe()
        End If
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
        PublicSettings.SelectedFormTag = ActiveMdiChild
        If TypeOf (PublicSettings.SelectedFormTag) Is PelmeLin.MainForm Then
            Dim frm As MainForm = DirectCast(PublicSettings.SelectedFormTag, MainForm)
            frm.AktivateMe()
        End If
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons)

    End Sub

    ''' <summary>
    ''' MdiChildren gives an array, so closing forms inside the loop does not change the sequence
    ''' being walked.
    ''' </summary>
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim childForm As System.Windows.Forms.Form

        ' Close all child forms of the parent.
        For Each childForm In Me.MdiChildren
            childForm.Close()
        Next
    End Sub

    Private Sub MDIParent1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Errors are ignored so that a failure to close the splash form cannot stop the exit.
        On Error Resume Next
        SplashScreen1.Close()
        Application.Exit()
    End Sub

    Private Sub DeleteTEmp()
        ' Errors while deleting are swallowed. If a file is locked, part of the folder may remain,
        ' and CreateTEmp then finds that the folder already exists.
        If My.Computer.FileSystem.DirectoryExists(PublicSettings.GPR_temp) Then

            Try
                My.Computer.FileSystem.DeleteDirectory(PublicSettings.GPR_temp, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub CreateTEmp()
        ' Creation errors are ignored, so the folder may still be missing afterwards; callers get
        ' no signal either way.
        If My.Computer.FileSystem.DirectoryExists(PublicSettings.GPR_temp) = False Then
            Try
                My.Computer.FileSystem.CreateDirectory(PublicSettings.GPR_temp)
            Catch ex As Exception
            End Try
        End If

    End Sub

    Private Sub CreateDir()
        If My.Computer.FileSystem.DirectoryExists(DefDir) = False Then
            Try
                My.Computer.FileSystem.CreateDirectory(DefDir)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Like CreateTEmp, this fails silently: a path that cannot be created leaves no folder and
    ''' raises nothing.
    ''' </summary>
    Private Sub CreatePDFDir()
        If My.Computer.FileSystem.DirectoryExists(PublicSettings.PDFDir) = False Then
            Try
                My.Computer.FileSystem.CreateDirectory(PublicSettings.PDFDir)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub StartAplicationX()    'when the form Opening
        ' Deleting and then recreating GPR_temp at each start gives every session an empty temp
        ' folder.
        PublicSettings.TempFolderPath = System.IO.Path.GetTempPath()
        PublicSettings.GPR_temp = PublicSettings.TempFolderPath & "\GPRTemp"

        DeleteTEmp()
        CreateTEmp()

        Dim regKey As RegistryKey
        PaletteTransform.workFile_PT = My.Computer.FileSystem.GetTempFileName()

        Dim FileName_noPath_PT As String
        FileName_noPath_PT = My.Computer.FileSystem.GetName(PaletteTransform.workFile_PT)
        CleanFile.DoStaticCorrection = False
        CleanFile.TrInfo = False

        ' CreateSubKey opens the key if it exists, or creates it, under the current user. If
        ' APPDATA is absent, only a message is shown, and the paths below are built from whatever
        ' AppFPath already held.
        regKey = Registry.CurrentUser.CreateSubKey("Volatile Environment")
        If regKey.GetValue("APPDATA") Is Nothing Then
            MessageBox.Show("Error: Application Data Path not found", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            PublicSettings.AppFPath = CType(regKey.GetValue("APPDATA"), String)
        End If


        ' Every settings path derives from AppFPath, so these assignments must come after the
        ' registry read and before ReadINI uses INIDirectory.
        PublicSettings.PalDirAdd = PublicSettings.AppFPath & "\PelmeLin_Viewer\GPRpal\PelmeLinPalette\"   'All palettes
        PublicSettings.TransformPath = PublicSettings.AppFPath & "\PelmeLin_Viewer\GPRpal\prog\tr\"


        PublicSettings.WpalPath = PublicSettings.AppFPath & "\PelmeLin_Viewer\GPRpal\PelmeLinPalette\w.pal"
        PublicSettings.AScFile = PublicSettings.AppFPath & "\PelmeLin_Viewer\asc.tx"
        PublicSettings.INIDirectory = PublicSettings.AppFPath & "\PelmeLin_Viewer\PelmeLin_Viewer.ini"
        ' The startup folder set here is where OpenRecentFile puts its read-only copy.
        PublicSettings.APDataPath = Application.StartupPath

        tstTraceNr.Visible = False
        CleanFile.DoCorrection = False

        ReadINI()
        ' LastPath starts empty each session, whatever ReadINI loaded; OpenFile sets it from the
        ' first file opened.
        PublicSettings.LastPath = String.Empty

        ' Built after ReadINI, so any PaN value that ReadINI sets is the one used here.
        PublicSettings.PalName = PublicSettings.PalDirAdd & "\" & PublicSettings.PaN
        ' The splash is hidden and the main window shown here; Load may then show the splash again
        ' as a modal dialog.
        SplashScreen1.Visible = False
        Me.Show()

    End Sub

    Private Sub MDIParent1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ApplicationName As String = Process.GetCurrentProcess.MainModule.ModuleName
        Dim ProcessName As String = System.IO.Path.GetFileNameWithoutExtension(ApplicationName)

        ' The list of matching processes includes this one, so a length above 1 means another
        ' instance is running. Exit Sub prevents StartAplicationX from running for the instance
        ' that is closing.
        If Process.GetProcessesByName(ProcessName).Length > 1 Then
            MsgBox("This program is already running!", MsgBoxStyle.Exclamation, "PelmeLin® Viewer")

            Application.Exit()
            Exit Sub
        End If


        'the current version number
        PublicSettings.VertionNr = "1.3.6"

        StartAplicationX() 'when the form Opening
        ' With Bg equal to 0, the splash is shown modally, so the next line runs only after the
        ' splash closes.
        If PublicSettings.Bg = 0 Then
            SplashScreen1.ShowDialog()
            RG.Visible = True
        Else
            RG.Visible = False
        End If

    End Sub

End Class
