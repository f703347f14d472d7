' Converts the radar scans held in the temporary file PublicSettings.MyTmpFile into an 8-bit file
' at PathFile, with a 1024-byte header followed by one byte per sample. The active child must be a
' MainForm, whose labels supply scans per metre, spacing and time range. The samples per trace are
' first rounded to a power of two (HeaderAm). The header is written next, either built from
' settings or copied from the source .dzt and patched. The float traces are then loaded, shifted
' by 32768 for 16-bit data, scaled to bytes, stamped with marker bytes and written trace by trace.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class MDIParent1
	Inherits System.Windows.Forms.Form

'_____________________________________________________________________________________
	Private Sub Save8BITS_DZT()
		Dim rangevalue As Long
		Dim Time_Range As Single
		Dim Samples As Short
		Dim Cut_Am As Short

        ' Any runtime error in the file or conversion work jumps to ErrHandler, which closes every
        ' open file number.
        On Error GoTo ErrHandler


        ' Only a MainForm child is saved; for any other active child, or none, the method does
        ' nothing and shows no message.
        PublicSettings.SelectedFormTag = Me.ActiveMdiChild

        If TypeOf PublicSettings.SelectedFormTag Is MainForm Then

            Dim Frm As PelmeLin.MainForm
            Frm = CType(PublicSettings.SelectedFormTag, PelmeLin.MainForm)

            '________________________________________________________________________________________
            '_____SAVE 8 bits H _________________SAVE 8 bits H _________________SAVE 8 bits H_______
            'Save file in: 
            '8 bits H, header amount/128
            '8 bits DZT, header amount/1024

            Dim Ch_size As Short
            Ch_size = 8

            Dim SampleSize As Integer
            Dim q_value As Single
            Dim Page As Long
            Dim DA_Buffer() As Single
            Dim CH_Buffer() As Byte
            Dim filenum As Integer
            Dim filenumsource As Integer
            Dim filenumdzt As Integer
            Dim file2save As Integer

            Dim Mult As Long
            Dim ii As Integer
            Dim TwoMeters As Single
            Dim ScansMeters As Single
            Dim StrBuffer As String
            Dim LineNumber As Long
            Dim TempVal As Integer
            Dim DZT_line_size As Integer
            Dim tempString As String
            'real  header save
            Dim version1 As Byte
            Dim Data_offset As Short
            Dim sample_rate As Single
            Dim bits2save As Byte
            Dim Samples2save As Short
            Dim Sam As Short
            Dim FileexSaveHeder As String
            Dim DConstant As Single
            Dim Sp_cm As Single
            Dim Tmpstr As String
            Dim ptr As Long
            Dim Loop1 As Long
            Dim tempInt As Integer


            Samples = PublicSettings.Sp_Samples

            Time_Range = PublicSettings.Time_Range
            DConstant = PublicSettings.DConst
            ' Holds 1026 bytes (indices 0 to 1025), so a .dzt source contributes its first 1026
            ' bytes as the header template.
            CH_Buffer = New Byte(1025) {}




            Dim HeaderAm As Short
            Dim igg As Long
            Dim PathFile_dzt As String
            Dim tempStr2 As String = Space(250)
            ' Finds whether Sp_Samples is an exact power of two from 4 to 65536; if so HeaderAm
            ' takes it unchanged, for example 512 stays 512.
            HeaderAm = 0
            Mult = 2

            Do Until Mult > 16
                rangevalue = 2 ^ Mult

                If rangevalue = PublicSettings.Sp_Samples Then
                    HeaderAm = PublicSettings.Sp_Samples
                    Exit Do
                End If
                Mult += 1
            Loop
            ' Otherwise Cut_Am becomes the exponent of the next larger power of two, for example
            ' 500 samples gives Cut_Am = 9 (512). PadTr 0 then pads to 512 and PadTr 1 truncates
            ' to 256.
            If HeaderAm = 0 Then

                Mult = 2
                Do Until Mult > 16

                    rangevalue = 2 ^ Mult

                    If rangevalue > PublicSettings.Sp_Samples Then
                        Cut_Am = Mult
                        Exit Do
                    End If
                    Mult += 1
                Loop

                If CleanFile.PadTr = 0 Then HeaderAm = 2 ^ Cut_Am
                If CleanFile.PadTr = 1 Then HeaderAm = 2 ^ (Cut_Am - 1)
            End If
            Dim SS_Size As Short
            ' From here Samples is the rounded count written to the header, not the count stored
            ' in the temporary file.
            Samples = HeaderAm

            Me.pbSave.Maximum = PublicSettings.Sp_Amount + 1
            Me.pbSave.Minimum = 0
            Me.pbSave.Value = 0
            Me.pbSave.Visible = True
            Tmpstr = PathFile.ToString
            ' The output name is PathFile with any "8bits_dzt" text replaced by "dzt".
            PathFile = Tmpstr.Replace("8bits_dzt", "dzt")
            Dim extention As String = LCase(System.IO.Path.GetExtension(PublicSettings.OpenFileName))
            filenum = FreeFile()

            ' For a source that is not .dzt, the header is built field by field. FilePut positions
            ' are 1-based byte offsets, so position 3 is the third byte of the file.
            If extention <> ".dzt" Then

                FileOpen(filenum, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)

                version1 = 255
                FilePut(filenum, version1, 1)
                SS_Size = 1024
                FilePut(filenum, SS_Size, 3)
                FilePut(filenum, Samples, 5)
                Ch_size = 8

                FilePut(filenum, Ch_size, 7)
                If PublicSettings.SP_ScansSecond <> 0 Then
                    sample_rate = PublicSettings.SP_ScansSecond
                    FilePut(filenum, sample_rate, 11)

                End If

                ' Fix truncates the label's value toward zero, and the result is also stored back
                ' into PublicSettings.
                PublicSettings.SP_ScansMeter = Fix(Frm.lblScMet.Text)
                FilePut(filenum, PublicSettings.SP_ScansMeter, 15)

                ' The spacing field is written as the reciprocal of the label value, and only when
                ' that value is positive, which avoids a division by zero. For example, 2 gives
                ' 0.5.
                If (Frm.lblMMM.Text > 0) Then
                    Sp_cm = 1 / Frm.lblMMM.Text
                    FilePut(filenum, Sp_cm, 19)
                End If
                Time_Range = Frm.lblRange.Text
                FilePut(filenum, Time_Range, 27)
                ' Header text goes at byte 650; its start is stored at position 45 and its
                ' character count at 47, both as Short.
                Data_offset = 650
                If (CleanFile.str_Text <> "") Then
                    FilePut(filenum, CleanFile.str_Text, Data_offset)
                    SS_Size = Data_offset
                    FilePut(filenum, SS_Size, 45)
                    SS_Size = CleanFile.str_Text.Length
                    FilePut(filenum, SS_Size, 47)
                End If
                FilePut(filenum, DConstant, 55)
                FileClose(filenum)

            End If

            ' For a .dzt source, its leading bytes are copied unchanged, and only the sample
            ' count, bit size, time range and dielectric value are overwritten.
            If extention = ".dzt" Then

                filenumdzt = FreeFile()
                FileOpen(filenumdzt, PublicSettings.OpenFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                FileGet(filenumdzt, CH_Buffer, 1)
                FileClose(filenumdzt)
                FileOpen(filenum, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                FilePut(filenum, CH_Buffer, 1)

                FilePut(filenum, Samples, 5)
                Ch_size = 8

                FilePut(filenum, Ch_size, 7)

                FilePut(filenum, Time_Range, 27)
                FilePut(filenum, DConstant, 55)

                version1 = 0

                If TypeOf PublicSettings.SelectedFormTag Is MainForm Then
                    Frm = CType(PublicSettings.SelectedFormTag, PelmeLin.MainForm)

                    ' When the source text area has a known start, its old HederTextLen bytes are
                    ' zeroed first, so a shorter new text leaves no leftover characters. The new
                    ' text is then written from that same start.
                    If GSII.Start_text > 0 Then

                        Data_offset = GSII.Start_text
                        If CleanFile.HederTextLen > 0 Then
                            For igg = 0 To CleanFile.HederTextLen - 1

                                FilePut(filenum, version1, GSII.Start_text + igg)
                            Next igg
                        End If
                    Else
                        Data_offset = 650
                    End If

                    If (CleanFile.str_Text <> "") Then
                        FilePut(filenum, CleanFile.str_Text, Data_offset)
                        SS_Size = Data_offset
                        FilePut(filenum, SS_Size, 45)
                        SS_Size = CleanFile.str_Text.Length
                        FilePut(filenum, SS_Size, 47)
                    End If
                End If
                FileClose(filenum)

            End If
            '_________________________________________________________________________________
            '_________________________________________________________________________________


            file2save = FreeFile()
            ' The temporary file holds Single values; each trace is Sp_Samples + 4 values, which
            ' is 4 bytes each.
            FileOpen(file2save, PublicSettings.MyTmpFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
            filenum = FreeFile()
            FileOpen(filenum, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)


            Dim Xa As String
            Dim Ya As String
            Dim XNm As Double
            Dim YNm As Double
            Dim Tmb_idx As Long
            Dim TmpVal As Single
            Dim SamplePeriod As Single
            Dim TimeRange As Single
            Dim Output As String
            Dim temp_value As Single

            ' GetTempFileName creates an empty temporary file; it is deleted again once the output
            ' file is closed.
            Output = My.Computer.FileSystem.GetTempFileName
            Tmb_idx = 0

            Dim Loc As Long
            Loc = LOF(file2save)
            ' The trace count comes from the file length. For example, a 206400-byte file with 512
            ' samples gives 206400 / 4 / 516 = 100 traces.
            PublicSettings.Sp_Amount = CLng(Loc / 4 / (PublicSettings.Sp_Samples + 4))
            DA_size = CLng(PublicSettings.Sp_Amount * (PublicSettings.Sp_Samples + 4) - 1)
            ReDim DA_Buffer(DA_size)

            Tmb_idx = PublicSettings.Sp_Samples - 1
            Me.Cursor = Cursors.WaitCursor
            FileGet(file2save, DA_Buffer, 1)
            FileClose(file2save)
            ' Markers are read from the unshifted data. A trace is marked when its first value
            ' equals MaxB_y; when SP_MarkerAm is 0, every entry keeps its default of 0.
            ReDim CleanFile.SaveMarkers(PublicSettings.Sp_Amount)
            If PublicSettings.SP_MarkerAm > 0 Then
                For ptr = 0 To PublicSettings.Sp_Amount - 1
                    Tmb_idx = CLng(ptr * (PublicSettings.Sp_Samples + 4))
                    CleanFile.SaveMarkers(ptr) = 0
                    If (DA_Buffer(Tmb_idx) = PublicSettings.MaxB_y) Then
                        CleanFile.SaveMarkers(ptr) = 1
                    End If

                Next ptr
            End If
            ' TRY offset 32768 for 16bits S

            Dim Loc_Mrksr As Long
            Dim OFFSET_buffer() As Single
            Loc_Mrksr = PublicSettings.Sp_Samples + 4 - 1
            ReDim OFFSET_buffer(Loc_Mrksr)

            ' For 16-bit data, each trace is shifted by 32768 and written to a copy of the
            ' temporary file, so MyTmpFile itself is left unchanged. The shifted copy is then
            ' reloaded into DA_Buffer and deleted.
            If PublicSettings.Sp_bits = 16 Then

                Dim Output2 As String
                Output2 = My.Computer.FileSystem.GetTempFileName
                System.IO.File.Copy(PublicSettings.MyTmpFile, Output2, True)

                Dim file2save32768 As Integer
                file2save32768 = FreeFile()
                FileOpen(file2save32768, Output2, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                file2save = FreeFile()
                FileOpen(file2save, PublicSettings.MyTmpFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)

                Me.pbSave.Maximum = PublicSettings.Sp_Amount + 1
                Me.pbSave.Minimum = 0
                Me.pbSave.Value = 0
                Me.pbSave.Visible = True

                Me.lblPS.Visible = True
                Me.lblPS.Text = "Recalculating Data Values"

                For ptr = 0 To PublicSettings.Sp_Amount - 1

                    System.Windows.Forms.Application.DoEvents()

                    Me.pbSave.Value = ptr
                    ' This is the 1-based byte position of trace ptr. For example, with 512
                    ' samples, trace 2 starts at 2 * 516 * 4 + 1 = 4129.
                    Tmb_idx = CLng(ptr * (PublicSettings.Sp_Samples + 4) * 4 + 1)

                    ' The loop stops early if a whole trace would run past the end of the file.
                    If Tmb_idx + (PublicSettings.Sp_Samples + 4) * 4 > LOF(file2save) + 1 Then Exit For
                    FileGet(file2save, OFFSET_buffer, Tmb_idx)


                    For Loop1 = 1 To PublicSettings.Sp_Samples
                        OFFSET_buffer(Loop1) = OFFSET_buffer(Loop1) + 32768
                    Next Loop1
                    FilePut(file2save32768, OFFSET_buffer, Tmb_idx)
                Next ptr
                ' The trace count and buffer size are recomputed from the shifted copy, which now
                ' replaces the data loaded earlier.
                Loc = LOF(file2save32768)
                PublicSettings.Sp_Amount = CLng(Loc / 4 / (PublicSettings.Sp_Samples + 4))
                DA_size = CLng(PublicSettings.Sp_Amount * (PublicSettings.Sp_Samples + 4) - 1)
                ReDim DA_Buffer(DA_size)

                FileGet(file2save32768, DA_Buffer, 1)
                FileClose(file2save32768)
                FileClose(file2save)
                Kill(Output2)
            End If

            ' END TRY offset 32768 for 16bits S
            '
            Me.pbSave.Maximum = PublicSettings.Sp_Amount + 1
            Me.pbSave.Minimum = 0
            Me.pbSave.Value = 0
            Me.pbSave.Visible = True

            Me.lblPS.Visible = True
            Me.lblPS.Text = "Saving file"


            ' Exact power-of-two case: each trace's samples are scaled straight into CH_Buffer
            ' with no padding or cutting.
            If PublicSettings.Sp_Samples = HeaderAm Then
                DA_size = HeaderAm
                ReDim CH_Buffer(DA_size)
                For ptr = 0 To PublicSettings.Sp_Amount - 1

                    System.Windows.Forms.Application.DoEvents()

                    Me.pbSave.Value = ptr
                    Tmb_idx = CLng(ptr * (PublicSettings.Sp_Samples + 4))
                    TempVal = 0
                    For Loop1 = 0 To PublicSettings.Sp_Samples - 1
                        Tmb_idx = CLng((PublicSettings.Sp_Samples + 4) * ptr + Loop1)
                        ' This maps the range 0 to 65536 onto 0 to 255, and the result is then
                        ' clamped. For example, 32768 * 255 / 65536 = 127.5, which CInt rounds to
                        ' the even value 128.
                        tempInt = CInt(DA_Buffer(Tmb_idx) * 255 / 65536)
                        If (tempInt >= 255) Then tempInt = 255
                        If tempInt < 0 Then tempInt = 0
                        CH_Buffer(TempVal) = CByte(tempInt)
                        TempVal = TempVal + 1
                    Next Loop1


                    ' The first two bytes of each trace are overwritten: 255,255 for an unmarked
                    ' trace and 255,100 for a marked one. The bound check matters because
                    ' Sp_Amount may have been recomputed after SaveMarkers was sized.
                    If ptr <= UBound(CleanFile.SaveMarkers) Then

                        If CleanFile.SaveMarkers(ptr) = 0 Then
                            CH_Buffer(0) = 255
                            CH_Buffer(1) = 255
                        End If

                        If CleanFile.SaveMarkers(ptr) = 1 Then
                            CH_Buffer(0) = 255
                            CH_Buffer(1) = 100
                        End If
                    End If


                    ' Traces follow the 1024-byte header, each taking Sp_Samples bytes; the +1
                    ' converts to a 1-based FilePut position.
                    Page = 1024 + 1 + ptr * CLng(PublicSettings.Sp_Samples)
                    FilePut(filenum, CH_Buffer, Page)

                Next ptr

                Me.pbSave.Visible = False

            End If


            ' When the source count is not a power of two, PadTr selects between padding up to
            ' HeaderAm and truncating down to it.
            If PublicSettings.Sp_Samples <> HeaderAm Then

                '________PADDING FILE___________________________________________________
                '________PADDING FILE___________________________________________________

                DA_size = HeaderAm
                ReDim CH_Buffer(DA_size)
                Me.pbSave.Maximum = PublicSettings.Sp_Amount + 1
                Me.pbSave.Minimum = 0
                Me.pbSave.Value = 0
                Me.pbSave.Visible = True

                Me.lblPS.Visible = True
                Me.lblPS.Text = "Saving file_padding"

                '_____PADDING.Type behavior. Pad  rows to next power of 2
                If CleanFile.PadTr = 0 Then

                    ' The buffer is filled with 128 once, before the trace loop. Positions from
                    ' Sp_Samples to HeaderAm - 1 are never overwritten, so every trace ends with
                    ' mid-scale padding.
                    For Loop1 = 0 To HeaderAm - 1
                        CH_Buffer(Loop1) = 128
                    Next Loop1

                    '_____Save file.Pad
                    For ptr = 0 To PublicSettings.Sp_Amount - 1

                        System.Windows.Forms.Application.DoEvents()

                        Me.pbSave.Value = ptr
                        Tmb_idx = CLng(ptr * (PublicSettings.Sp_Samples + 4))
                        TempVal = 0
                        For Loop1 = 0 To PublicSettings.Sp_Samples - 1
                            Tmb_idx = CLng((PublicSettings.Sp_Samples + 4) * ptr + Loop1)
                            tempInt = CInt(DA_Buffer(Tmb_idx) * 255 / 65536)
                            If (tempInt >= 255) Then tempInt = 255
                            If tempInt < 0 Then tempInt = 0

                            CH_Buffer(TempVal) = CByte(tempInt)
                            TempVal = TempVal + 1
                        Next Loop1

                        If ptr <= UBound(CleanFile.SaveMarkers) Then
                            If CleanFile.SaveMarkers(ptr) = 0 Then
                                CH_Buffer(0) = 255
                                CH_Buffer(1) = 255
                            End If

                            If CleanFile.SaveMarkers(ptr) = 1 Then
                                CH_Buffer(0) = 255
                                CH_Buffer(1) = 100
                            End If
                        End If

                        ' As in the exact case, traces start at byte offset 1024 + ptr * HeaderAm.
                        Page = 1024 + 1 + ptr * CLng(HeaderAm)
                        FilePut(filenum, CH_Buffer, Page)
                    Next ptr
                    ' The time range is scaled to the new length so each sample keeps its time
                    ' step. For example, 512 * 50 / 500 gives 51.2.
                    Time_Range = HeaderAm * PublicSettings.Time_Range / PublicSettings.Sp_Samples
                    FilePut(filenum, Time_Range, 27)
                    Me.pbSave.Visible = False
                End If

                '_____PAddING.Type behavior. truncate rows to previous power of 2
                If CleanFile.PadTr = 1 Then

                    Me.pbSave.Maximum = PublicSettings.Sp_Amount + 1
                    Me.pbSave.Minimum = 0
                    Me.pbSave.Value = 0
                    Me.pbSave.Visible = True

                    Me.lblPS.Visible = True
                    Me.lblPS.Text = "Saving file_troncate"
                    '_____Save file.Truncate
                    For ptr = 0 To PublicSettings.Sp_Amount - 1

                        System.Windows.Forms.Application.DoEvents()

                        Me.pbSave.Value = ptr
                        Tmb_idx = CLng(ptr * (PublicSettings.Sp_Samples + 4))
                        TempVal = 0
                        ' Only the first HeaderAm samples of each trace are kept; the rest of the
                        ' trace is dropped.
                        For Loop1 = 0 To HeaderAm - 1
                            Tmb_idx = CLng((PublicSettings.Sp_Samples + 4) * ptr + Loop1)
                            tempInt = CInt(DA_Buffer(Tmb_idx) * 255 / 65536)
                            If (tempInt >= 255) Then tempInt = 255
                            If tempInt < 0 Then tempInt = 0
                            CH_Buffer(TempVal) = CByte(tempInt)
                            TempVal = TempVal + 1
                        Next Loop1

                        If ptr <= UBound(CleanFile.SaveMarkers) Then

                            If CleanFile.SaveMarkers(ptr) = 0 Then
                                CH_Buffer(0) = 255
                                CH_Buffer(1) = 255
                            End If

                            If CleanFile.SaveMarkers(ptr) = 1 Then

                                CH_Buffer(0) = 255
                                CH_Buffer(1) = 100
                            End If


                        End If

                        Page = 1024 + 1 + ptr * CLng(HeaderAm)
                        FilePut(filenum, CH_Buffer, Page)
                    Next ptr
                    Me.pbSave.Visible = False
                    ' The time range shrinks in proportion. For example, 256 * 50 / 500 gives
                    ' 25.6.
                    Time_Range = HeaderAm * PublicSettings.Time_Range / PublicSettings.Sp_Samples
                    FilePut(filenum, Time_Range, 27)

                End If

            End If


            FileClose(filenum)
            ' This removes the empty temporary file created before the data was loaded.
            Kill(Output)
            '_________________________________________________________________________________
            '_________________________________________________________________________________
            MsgBox("File saved")

            Me.pbSave.Visible = False
            Me.lblPS.Visible = False
            Me.Cursor = Cursors.Default

            Me.pbSave.Visible = False

        End If
        Exit Sub
' Any error in the steps above ends here with a message, the files are closed, and the cursor and
' progress controls are reset.
ErrHandler:
        FileClose()
        MsgBox("File wasn't saved, please try again.")
        Me.Cursor = Cursors.Default
        Me.pbSave.Visible = False
        Me.lblPS.Visible = False

    End Sub

End Class
