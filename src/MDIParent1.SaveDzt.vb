' Writes the active window's scan data to a binary file in .dzt layout: a header area, then one
' fixed-stride block per scan starting at byte position 1025. The header is built from scratch for
' other source types, or copied from the opened .dzt and then patched. Scan values come from the
' temp file as rows of Singles, each Sp_Samples + 4 values wide, and are rescaled to 8-bit or
' 16-bit unsigned samples with a marker code in each scan's leading bytes. When the sample count
' is not a power of two, each scan is padded up or truncated down to one, and the stored time
' range is scaled to match.
Imports System.Math
Imports System.IO

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

#Region ".dzt & .dz2 file - wsio & padding"

    Private Sub SaveDZT()
        ' Any runtime error from here on jumps to label 100, including a label whose text is not
        ' numeric and any file I/O failure.
        On Error GoTo 100
        ' Only a MainForm child is saved; any other active child makes the method return without a
        ' message.
        SelectedFormTag = Me.ActiveMdiChild

        If TypeOf SelectedFormTag Is MainForm Then
            Dim f As MainForm = SelectedFormTag

            Dim Toggle_byte As Byte
            ' Held as a Short so FilePut writes exactly two bytes at position 7.
            Dim smp_bits As Short = Sp_bits
            Dim ds As Long
            Dim Data_Sample As Single
            Dim Temp_Sp_Am As Single
            Dim bt As Byte
            Dim init, i, j As Integer
            Dim n_ds As Short, k, l, m As Long
            Dim DA() As Single
            Dim DAbyte() As Byte
            Dim DAshort() As Short
            Dim sh As UShort
            Dim n, n2, p As Short
            Dim ds1, ds2, fst As Long
            Dim Add_bot As Single
            Dim INDX, nn As Integer, v1 As Single
            Dim MOH As Double
            Dim ex_text As String
            Dim dl As Long
            Dim Y, pad2p2, x As Short
            Dim tmn As Long
            Dim PX As Single
            Dim CH As Integer
            Dim offst As Long

            ' Declared with upper bound 1025, so it holds 1026 bytes: the whole header region of
            ' an existing .dzt plus one byte.
            Dim px_byte(1025) As Byte
            Dim Sp_smp_pad As Short = Sp_Samples

            Dim rg As Single = Time_Range

            Dim exr As Single

            Dim ts As String = Space(250)

            ' If Sp_Samples is exactly 2^k for k from 2 to 16, the scans are written at their own
            ' length and p equals Sp_Samples.
            p = 0
            For k = 2 To 16
                ds = 2 ^ k
                If ds = Sp_Samples Then
                    p = Sp_Samples
                    Exit For
                End If
            Next k
            ' Otherwise n is the exponent of the next power of two above Sp_Samples. For example,
            ' with 500 samples n = 9, so PadTr 0 pads to p = 512 and PadTr 1 truncates to p = 256.
            If p = 0 Then
                For k = 2 To 16
                    ds = 2 ^ k
                    If ds > Sp_Samples Then
                        n = k
                        Exit For
                    End If
                Next k
                If CleanFile.PadTr = 0 Then p = 2 ^ (n)
                If CleanFile.PadTr = 1 Then p = 2 ^ (n - 1)
            End If

            Sp_smp_pad = p

            ' Sp_Amount here is still the value from before the temp file is measured below.
            pbSave.Maximum = Sp_Amount + 1
            pbSave.Minimum = 0
            pbSave.Value = 0
            pbSave.Visible = True
            lblPS.Visible = True
            lblPS.Text = ("Saving file")

            Dim ext2 As String
            ' The extension of the originally opened file chooses between building a fresh header
            ' and copying the existing .dzt header.
            ext2 = LCase(System.IO.Path.GetExtension(OpenFileName))

            ' This handle is reused for every open of PathFile in this method. Position arguments
            ' to FilePut/FileGet are 1-based byte offsets.
            init = FreeFile()
            If ext2 <> ".dzt" Then

                FileOpen(init, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

                Toggle_byte = 255
                FilePut(init, Toggle_byte, 1)

                n_ds = 1024
                ' 1024 is the byte count before the scan data, which is written from position 1025
                ' onward.
                FilePut(init, n_ds, 3) 'n sampel

                FilePut(init, Sp_smp_pad, 5)
                FilePut(init, smp_bits, 7)
                ' Scans per second is written as a Single, and only when nonzero; otherwise those
                ' bytes are left untouched.
                If SP_ScansSecond <> 0 Then
                    Temp_Sp_Am = SP_ScansSecond
                    FilePut(init, Temp_Sp_Am, 11)
                End If

                ' Fix truncates the label value, and the result also overwrites the shared
                ' SP_ScansMeter.
                SP_ScansMeter = Fix(f.lblScMet.Text)
                FilePut(init, SP_ScansMeter, 15) '#15-scans per meter


                ' The label text is converted implicitly. Its reciprocal is stored at 19, so a
                ' label of 0.05 stores 20. A zero or negative value skips the field.
                If f.lblMMM.Text > 0 Then
                    v1 = 1 / f.lblMMM.Text
                    FilePut(init, v1, 19)
                End If


                ' In this branch the stored range comes from the label, not from Time_Range.
                rg = f.lblRange.Text
                FilePut(init, (rg), 27)
                n2 = 650
                ' The header text goes at byte 650. Its offset (45) and its length (47) are stored
                ' as Shorts so a reader can find it.
                If CleanFile.str_Text <> "" Then
                    FilePut(init, CleanFile.str_Text, n2, False)
                    n_ds = n2
                    FilePut(init, n_ds, 45)

                    n_ds = CleanFile.str_Text.Length
                    FilePut(init, n_ds, 47)
                End If
                FilePut(init, (DConst), 55)
                FileClose(init)
            End If

            If ext2 = ".dzt" Then
                fst = FreeFile()
                ' The original .dzt's header bytes are read so that any fields this method doesn't
                ' set keep their original values.
                FileOpen(fst, OpenFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
                FileGet(fst, px_byte, 1) 'wsio
                FileClose(fst)

                FileOpen(init, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
                ' After the copy, only the padded sample count, time range and DConst are
                ' overwritten.
                FilePut(init, px_byte, 1, False)
                FilePut(init, Sp_smp_pad, 5)
                FilePut(init, rg, 27)
                FilePut(init, (DConst), 55)
                Toggle_byte = 0

                If TypeOf SelectedFormTag Is MainForm Then
                    f = SelectedFormTag

                    ' The old header text is blanked with zero bytes at its original offset, so a
                    ' shorter new text leaves no leftover characters. The new text is then written
                    ' at that same offset, or at 650 if the old file recorded none.
                    If GSII.Start_text > 0 Then
                        n2 = GSII.Start_text
                        If CleanFile.HederTextLen > 0 Then
                            For m = 0 To CleanFile.HederTextLen - 1
                                dl = GSII.Start_text + m
                                FilePut(init, Toggle_byte, dl)
                            Next m
                        End If
                    Else
                        n2 = 650
                    End If

                    If CleanFile.str_Text <> "" Then
                        FilePut(init, CleanFile.str_Text, n2, False)
                        n_ds = n2
                        FilePut(init, n_ds, 45)

                        n_ds = CleanFile.str_Text.Length
                        FilePut(init, n_ds, 47)
                    End If
                End If
                FileClose(init)

            End If

            j = FreeFile()
            FileOpen(j, MyTmpFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

            init = FreeFile()
            FileOpen(init, PathFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

            tmn = 0

            ds2 = LOF(j)
            ' Each temp-file row is Sp_Samples + 4 Singles of 4 bytes. For example, 100 scans of
            ' 512 samples give 100 × 516 × 4 = 206400 bytes, and 206400 / 4 / 516 = 100 scans.
            Sp_Amount = ds2 / 4 / (Sp_Samples + 4) ' increce with 4 for every row;  divide 4 in case of sngale

            ' DA covers the whole temp file, extra four values per row included.
            DA_size = ((Sp_Amount * (Sp_Samples + 4)) - 1)
            ReDim DA(0 To DA_size)  'divide 4 in case of sngale

            ds2 = Sp_Samples - 1


            ' The temp file is then read into DA in a single FileGet and closed before any output
            ' is written.
            Cursor = Cursors.WaitCursor

            'READ "MyTmpFile" and put in DA()
            FileGet(j, DA, 1)
            FileClose(j)

            ' ReDim without Preserve zero-fills the array, so when there are no markers every scan
            ' gets code 0. Its upper bound is Sp_Amount, so the later k <= UBound checks hold for
            ' every scan.
            ReDim CleanFile.SaveMarkers(0 To Sp_Amount)
            Dim sp As Integer
            'sets save mark 1 or 0 for all scans
            If SP_MarkerAm > 0 Then
                For k = 0 To Sp_Amount - 1
                    ds = k * (Sp_Samples + 4)
                    CleanFile.SaveMarkers(k) = 0
                    ' A scan is marked when the first value of its row equals MaxB_y.
                    If DA(CInt(ds)) = MaxB_y Then CleanFile.SaveMarkers(k) = 1
                Next k
            End If


            If Sp_bits = 8 Then
                pbSave.Maximum = Sp_Amount + 1
                pbSave.Minimum = 0
                pbSave.Value = 0
                pbSave.Visible = True
                lblPS.Visible = True
                lblPS.Text = ("Saving file")

                ' The power-of-two case writes each scan at a stride of Sp_Samples bytes. The
                ' buffer has p + 1 bytes, so its last byte lands in the next scan's slot and is
                ' overwritten by that scan's write.
                If Sp_Samples = p Then
                    DA_size = p
                    ReDim DAbyte(0 To DA_size)

                    For k = 0 To Sp_Amount - 1
                        Application.DoEvents()
                        pbSave.Value = k
                        ds = k * (Sp_Samples + 4)
                        tmn = 0
                        For l = 0 To Sp_Samples - 1
                            ds = (Sp_Samples + 4) * k + l
                            ' Samples are shifted by 128, rounded and clamped to 0..255. For
                            ' example, 50.4 becomes 178 and -200 becomes 0.
                            sp = Round(DA(CInt(ds)) + 128)
                            If sp >= 255 Then sp = 255
                            If sp < 0 Then sp = 0
                            DAbyte(tmn) = sp
                            tmn += 1
                        Next l
                        ' The first two sample bytes are replaced by the marker code: 255,255 for
                        ' unmarked scans and 255,100 for marked ones.
                        If k <= UBound(CleanFile.SaveMarkers) Then
                            If CleanFile.SaveMarkers(k) = 0 Then
                                DAbyte(0) = 255
                                DAbyte(1) = 255
                            End If
                            If CleanFile.SaveMarkers(k) = 1 Then
                                DAbyte(0) = 255
                                DAbyte(1) = 100
                            End If
                        End If
                        offst = 1025 + (k * Sp_Samples)
                        FilePut(init, DAbyte, offst, False)
                    Next k
                    pbSave.Visible = False
                End If


                If Sp_Samples <> p Then
                    DA_size = p
                    ReDim DAbyte(0 To DA_size)
                    pbSave.Maximum = Sp_Amount + 1
                    pbSave.Minimum = 0
                    pbSave.Value = 0
                    pbSave.Visible = True

                    ' The padding variant fills the buffer with the mid value 128 once. Only the
                    ' first Sp_Samples bytes are rewritten per scan, so the tail stays 128 in
                    ' every scan.
                    If CleanFile.PadTr = 0 Then
                        For k = 0 To p - 1
                            DAbyte(k) = 128
                        Next k


                        For k = 0 To Sp_Amount - 1
                            Application.DoEvents()
                            pbSave.Value = k
                            ds = k * (Sp_Samples + 4)
                            tmn = 0
                            For l = 0 To Sp_Samples - 1
                                ds = (Sp_Samples + 4) * k + l
                                sp = Round(DA(CInt(ds)) + 128)
                                If sp >= 255 Then sp = 255
                                If sp < 0 Then sp = 0
                                DAbyte(tmn) = sp
                                tmn += 1
                            Next l
                            If k <= UBound(CleanFile.SaveMarkers) Then
                                If CleanFile.SaveMarkers(k) = 0 Then
                                    DAbyte(0) = 255
                                    DAbyte(1) = 255
                                End If
                                If CleanFile.SaveMarkers(k) = 1 Then
                                    DAbyte(0) = 255
                                    DAbyte(1) = 100
                                End If
                            End If
                            ' Scans are laid out at a stride of p bytes, the padded length.
                            offst = 1025 + (k * p)
                            FilePut(init, DAbyte, offst, False)
                        Next k

                        ' The time range is scaled by p / Sp_Samples: 500 samples over 50 units
                        ' padded to 512 gives 51.2.
                        exr = (p * Time_Range) / Sp_Samples
                        FilePut(init, exr, 27)
                        pbSave.Visible = False
                    End If


                    If CleanFile.PadTr = 1 Then
                        pbSave.Maximum = Sp_Amount + 1
                        pbSave.Minimum = 0
                        pbSave.Value = 0
                        pbSave.Visible = True


                        For k = 0 To Sp_Amount - 1
                            Application.DoEvents()
                            pbSave.Value = k
                            ds = k * (Sp_Samples + 4)
                            tmn = 0
                            ' Truncation reads only the first p values of each row, so later
                            ' samples are dropped.
                            For l = 0 To p - 1
                                ds = (Sp_Samples + 4) * k + l
                                sp = Round(DA(CInt(ds)) + 128)
                                If sp >= 255 Then sp = 255
                                If sp < 0 Then sp = 0
                                DAbyte(tmn) = sp
                                tmn += 1
                            Next l
                            If k <= UBound(CleanFile.SaveMarkers) Then
                                If CleanFile.SaveMarkers(k) = 0 Then
                                    DAbyte(0) = 255
                                    DAbyte(1) = 255
                                End If
                                If CleanFile.SaveMarkers(k) = 1 Then
                                    DAbyte(0) = 255
                                    DAbyte(1) = 100
                                End If
                            End If
                            offst = 1025 + (k * p)
                            FilePut(init, DAbyte, offst, False)
                        Next k
                        pbSave.Visible = False

                        ' Here p < Sp_Samples, so the range shrinks: 256 × 50 / 500 = 25.6.
                        exr = (p * Time_Range) / Sp_Samples
                        FilePut(init, exr, 27)
                    End If
                End If
            End If

            If Sp_bits = 16 Then
                ' In 16-bit output the marker code occupies the first four bytes of each scan:
                ' 0,0,0,100 for marked scans and all zeros for unmarked ones.
                Dim MarkerTop(3) As Byte

                MarkerTop(0) = 0
                MarkerTop(1) = 0
                MarkerTop(2) = 0
                MarkerTop(3) = 100

                Dim MarkerBottom(3) As Byte
                MarkerBottom(0) = 0
                MarkerBottom(1) = 0
                MarkerBottom(2) = 0
                MarkerBottom(3) = 0

                If Sp_Samples = p Then

                    ' The buffer is 2 × Sp_Samples + 9 bytes. Scans are written every 2 ×
                    ' Sp_Samples bytes, so each write's tail is overwritten by the next scan.
                    DA_size = (Sp_Samples + 4) * 2
                    ReDim DAbyte(0 To DA_size)
                    pbSave.Maximum = Sp_Amount + 1
                    pbSave.Minimum = 0
                    pbSave.Value = 0
                    pbSave.Visible = True
                    lblPS.Visible = True
                    lblPS.Text = ("Saving file")

                    For k = 0 To Sp_Amount - 1
                        ' Samples start at byte 4, after the marker bytes, so sample l lands at
                        ' bytes 4 + 2l and 4 + 2l + 1.
                        tmn = 4
                        Application.DoEvents()
                        pbSave.Value = k

                        ' The loop copies Sp_Samples - 3 values. With 512 samples, l runs 0..508
                        ' and fills bytes 4..1021 of the 1024-byte slot.
                        For l = 0 To Sp_Samples - 4
                            ds = (Sp_Samples + 4) * k + l
                            ' The 16-bit samples are shifted by 32768. Anything at or above 65535
                            ' is stored as 65535, and anything below 0 as 0.
                            INDX = Round(DA(CInt(ds)) + 32768)
                            If INDX < 0 Then INDX = 0
                            If INDX >= 65535 Then
                                sh = 65535
                            Else
                                sh = INDX
                            End If
                            ' BitConverter emits the UShort in the machine's byte order.
                            Dim bytes() As Byte = BitConverter.GetBytes(sh)
                            If k <= UBound(CleanFile.SaveMarkers) Then
                                If CleanFile.SaveMarkers(k) = 0 Then
                                    ' The marker bytes are rewritten on every inner iteration,
                                    ' which always leaves bytes 0..3 holding the scan's marker
                                    ' code.
                                    Array.Copy(MarkerBottom, 0, DAbyte, 0, 4)

                                Else
                                    Array.Copy(MarkerTop, 0, DAbyte, 0, 4)

                                End If
                            End If
                            Array.Copy(bytes, 0, DAbyte, tmn, 2)

                            tmn = tmn + 2
                        Next l
                        ' Each 16-bit scan occupies 2 × Sp_Samples bytes from position 1025.
                        offst = 1025 + (k * (Sp_Samples * 2))
                        FilePut(init, DAbyte, offst, False)
                    Next k
                    pbSave.Visible = False
                End If

                If Sp_Samples <> p Then
                    DA_size = p * 2

                    ReDim DAbyte(0 To DA_size)
                    tmn = 0
                    ' The padding buffer is pre-filled with 32767 in every two-byte slot.
                    ' Positions past the copied samples keep that value in each scan.
                    For k = 0 To p - 1
                        sh = 32767
                        Dim bytes() As Byte = BitConverter.GetBytes(sh)

                        Array.Copy(bytes, 0, DAbyte, tmn, 2)
                        tmn = tmn + 2
                    Next k

                    If CleanFile.PadTr = 0 Then

                        pbSave.Maximum = Sp_Amount + 1
                        pbSave.Minimum = 0
                        pbSave.Value = 0
                        pbSave.Visible = True
                        lblPS.Visible = True
                        lblPS.Text = ("Saving file_padding")

                        For k = 0 To Sp_Amount - 1
                            Application.DoEvents()

                            tmn = 4
                            pbSave.Value = k
                            ' Padding copies the real samples, and the 32767 filler remains from
                            ' byte 2 × Sp_Samples - 2 up to 2p.
                            For l = 0 To Sp_Samples - 4
                                ds = (Sp_Samples + 4) * k + l
                                INDX = Round(DA(CInt(ds)) + 32768)
                                If INDX < 0 Then INDX = 0
                                If INDX >= 65535 Then
                                    sh = 65535
                                Else
                                    sh = INDX
                                End If

                                Dim bytes() As Byte = BitConverter.GetBytes(sh)
                                If k <= UBound(CleanFile.SaveMarkers) Then
                                    If CleanFile.SaveMarkers(k) = 0 Then
                                        Array.Copy(MarkerBottom, 0, DAbyte, 0, 4)

                                    Else
                                        Array.Copy(MarkerTop, 0, DAbyte, 0, 4)

                                    End If
                                End If
                                Array.Copy(bytes, 0, DAbyte, tmn, 2)

                                tmn += 2
                            Next l
                            ' Stride is 2p bytes, the padded scan length.
                            offst = 1025 + (k * (p * 2))
                            FilePut(init, DAbyte, offst, False)
                        Next k

                        ' Range scaled the same way as in the 8-bit case.
                        exr = (p * Time_Range) / Sp_Samples
                        FilePut(init, exr, 27)
                        pbSave.Visible = False
                    End If


                    If CleanFile.PadTr = 1 Then
                        pbSave.Maximum = Sp_Amount + 1
                        pbSave.Minimum = 0
                        pbSave.Value = 0
                        pbSave.Visible = True
                        lblPS.Visible = True
                        lblPS.Text = ("Saving file_troncate")

                        For k = 0 To Sp_Amount - 1
                            tmn = 4
                            Application.DoEvents()
                            pbSave.Value = k

                            ' Truncation copies p - 3 values per scan, filling bytes 4..2p - 3.
                            For l = 0 To p - 4
                                ds = (Sp_Samples + 4) * k + l
                                INDX = Round(DA(CInt(ds)) + 32768)
                                If INDX < 0 Then INDX = 0
                                If INDX >= 65535 Then
                                    sh = 65535
                                Else
                                    sh = INDX
                                End If
                                Dim bytes() As Byte = BitConverter.GetBytes(sh)
                                If k <= UBound(CleanFile.SaveMarkers) Then

                                    If CleanFile.SaveMarkers(k) = 0 Then
                                        Array.Copy(MarkerBottom, 0, DAbyte, 0, 4)

                                    Else
                                        Array.Copy(MarkerTop, 0, DAbyte, 0, 4)

                                    End If
                                End If
                                Array.Copy(bytes, 0, DAbyte, tmn, 2)

                                tmn += 2
                            Next l
                            offst = 1025 + (k * (p * 2))
                            FilePut(init, DAbyte, offst, False)
                        Next k
                        exr = (p * Time_Range) / Sp_Samples
                        FilePut(init, exr, 27)

                    End If
                    pbSave.Visible = False

                End If
            End If

            ' The success message is shown only after the output handle is closed.
            FileClose(init)
            MsgBox("File saved")

            pbSave.Visible = False
            Cursor = Cursors.Default
            pbSave.Visible = False
        End If
        ' Exit Sub keeps the normal path from falling into the error handler.
        Exit Sub

100:
        ' FileClose with no argument closes every file opened with FileOpen, so the temp file and
        ' output file are released whichever step failed.
        FileClose()
        MsgBox("File wasn't saved, please try again.")

        Cursor = Cursors.Default
        pbSave.Visible = False
    End Sub
#End Region


End Class
