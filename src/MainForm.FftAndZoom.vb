' Builds one amplitude spectrum from the scans in the binary file named by lblTempF, then lays out
' the scroll bars and rulers and derives depth values. GetFFT_Data picks the path. FullFFT
' transforms every record straight from that file. DoFastFFT first copies either a sample-windowed
' scan range or a thinned set of scans into a temp file, then transforms that copy. Both paths
' transform each scan and keep a running average or a per-bin peak hold. They convert the result
' to dB against PublicSettings.MaxB_y, locate the peak and minimum bins, derive frequency values
' into CleanFile and invalidate picWattefall. Every record is (Sp_SamplesLoc + 4) * 4 bytes long.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ' The FFT library's entry points; no code that is reached calls them.
    Private Declare Function EoFFTInit Lib "EoFFT" (ByVal hbsi As Integer, ByVal fftSize As Short, ByVal inputStamp As Integer, ByVal txStart As Integer, ByVal rcStart As Integer, ByVal qs As Integer, ByVal colors As Integer, ByVal maxF As Double, ByVal prf As Double, ByRef rows As Integer) As Integer
    ''' <summary>
    ''' Both buffers are ByRef Single; callers pass Data(1) and Imag(1) and then read the spectrum
    ''' back from those same arrays at indices 1 to FFTSIZE/2.
    ''' </summary>
    Private Declare Sub EoFFT Lib "EoFFT" (ByVal handle As Integer, ByRef re As Single, ByRef im As Single)
    Private Declare Sub EoFFTClose Lib "EoFFT" (ByVal handle As Integer)

    ''' <summary>
    ''' Download FFT in the memory - need very big memory
    ''' </summary>
    Private Sub FullFFT()
        Dim II As Long
        Dim iFile2, iFile1, Semifft As Integer
        Dim j, i As Long
        Dim MaxB, MinB As Single
        Dim MinP As Long
        Dim iY, sa As Long
        Dim CountCur2, NRow As Integer
        Dim jjx As Long
        Dim FileNumPos As Long
        Dim BaseYp3() As Single
        Const Vf = 1
        Dim BaseYp3_Accum() As Single       'Zero line for grafic
        Dim HandleFFT As Int32
        Dim HnFFT1 As String
        Dim ModFFT As Long
        Dim s0 As Long = 1
        Dim FILE_END, clEnd As Double
        ' SWORD holds exactly Sp_SamplesLoc singles, so one FileGet reads a scan's samples but not
        ' the 4 trailing values of its record.
        Dim SamPeFFT As Int16 = Sp_SamplesLoc - 1
        Dim SWORD() As Single
        ReDim SWORD(SamPeFFT)
        Dim FFT_MaxF As Long
        Dim P_Ar As Long
        ' A failing statement ends the run at FullFFT_Error, and no spectrum is published.
        On Error GoTo FullFFT_Error
        ''' Scale FFT
        MaxB = -PublicSettings.MaxB_y '-147.5
        MinB = PublicSettings.MaxB_y '17.5

        ModFFT = 0
        CleanFile.ScansAmount_fft = CleanFile.Scan_End - CleanFile.Scan_Start   'Amount Scans for FFT
        CleanFile.FFTSIZE = 0
        '' Find FFTSIZE
        For jjx = 2 To 16
            P_Ar = 2 ^ jjx                                                ' Freq which us defined as 2^16 = 65536 Th.
            If P_Ar = Sp_SamplesLoc Then
                CleanFile.FFTSIZE = Sp_SamplesLoc
                Exit For
            End If
        Next jjx
        ' Otherwise the size rounds up to the next power of two: 500 lies between 256 and 512, so
        ' FFTSIZE becomes 512. Fewer than 5 samples leave FFTSIZE at 0.
        If CleanFile.FFTSIZE = 0 Then
            For jjx = 2 To 16
                P_Ar = 2 ^ jjx
                FFT_MaxF = 2 ^ (jjx + 1)
                If (Sp_SamplesLoc > P_Ar And Sp_SamplesLoc < FFT_MaxF) Then
                    CleanFile.FFTSIZE = FFT_MaxF
                    Exit For
                End If
            Next jjx
        End If
        ' Only the lower half of the transform is kept; each result array gets UsfulDFT + 1
        ' elements, indices 0 to UsfulDFT.
        CleanFile.UsfulDFT = (CleanFile.FFTSIZE / 2)
        ReDim CleanFile.FFT_BaseYp(CleanFile.UsfulDFT)
        ReDim BaseYp3(CleanFile.UsfulDFT)
        ReDim BaseYp3_Accum(CleanFile.UsfulDFT)
        ReDim CleanFile.BaseYp(CleanFile.UsfulDFT)
        ReDim CleanFile.BaseXpArray(CleanFile.UsfulDFT)
        CleanFile.FFT_File = My.Computer.FileSystem.GetTempFileName()
        Dim TemFile = My.Computer.FileSystem.GetName(CleanFile.FFT_File)
        HnFFT1 = FreeFile()
        ' Pending window messages are pumped once before the long read loop starts.
        If PeekMessage(Message, 0, 0, 0, 0) Then
            Application.DoEvents()
        End If
        ReDim CleanFile.Data(CleanFile.FFTSIZE)
        ReDim CleanFile.Imag(CleanFile.FFTSIZE)
        ' The progress bar is laid directly over the HS scroll bar and hidden again when the loop
        ' ends or on error.
        Me.prFFT.Left = Me.HS.Left
        Me.prFFT.Width = Me.HS.Width
        Me.prFFT.Top = Me.HS.Top
        Me.prFFT.Height = Me.HS.Height + 3
        Me.prFFT.Visible = True
        Me.prFFT.Maximum = Sp_AmountLoc + 5
        Me.prFFT.Minimum = 0
        Me.prFFT.Value = 0
        MyTmpFile_val = Me.lblTempF.Text           ' FFT opened and read
        iFile1 = FreeFile()
        FileOpen(iFile1, MyTmpFile_val, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        iFile2 = FreeFile()
        FileOpen(iFile2, CleanFile.FFT_File, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1) ''' Temp File for FFT scan
        ''' YL Calculate the min And max value for the scale.
        For j = 1 To Sp_AmountLoc - 1                      ' Scan Start AT Sheme start=1000 Need be 0

            Application.DoEvents()
            ' Scan j starts at byte (j-1) * record length + 1; with 512 samples a record is 2064
            ' bytes, so scan 3 starts at 4129.
            FileNumPos = ((j - 1) * (Sp_SamplesLoc + 4) * 4) + 1                    ' from 1 position same as Start scan = 4 bytes
            ' The loop stops at the first record that would run past the end of the file, so a
            ' short file gives fewer scans.
            If FileNumPos + ((Sp_SamplesLoc + 4) * 4) > LOF(iFile1) + 1 Then Exit For
            FileGet(iFile1, SWORD, FileNumPos, False)
            ' Only Data(0) to Data(Sp_SamplesLoc - 1) are overwritten from the scan; higher
            ' indices keep whatever the array already holds.
            For i = 0 To Sp_SamplesLoc - 1
                CleanFile.Data(i) = SWORD(i)
            Next
            ' The previous scan's transform is closed before the next is opened.
            If Semifft <> 0 Then EoFFTClose(Semifft)
            ' FILE_END and clEnd are never assigned, so the maxF and prf arguments are 0; NRow is
            ' passed by reference.
            Semifft = EoFFTInit(2, CleanFile.FFTSIZE, Vf, 0, 0, 1, 130, FILE_END, clEnd, NRow)
            EoFFT(Semifft, CleanFile.Data(1), CleanFile.Imag(1))
            ' Bin i becomes FFT_BaseYp(i - 1) as twice the magnitude sqrt(re² + im²), so bin 1
            ' lands at index 0.
            For i = 1 To CleanFile.FFTSIZE / 2
                CleanFile.FFT_BaseYp(i - 1) = (Math.Pow(CleanFile.Data(i) ^ 2 + CleanFile.Imag(i) ^ 2, 0.5)) * 2
            Next
            ' Averaging mode covers bins 2 to FFTSIZE/2 - 1. Scan 1 is added to the zeroed buffer,
            ' and each later scan is averaged pairwise with it. Values 4, 8 and 2 give 4, then 6,
            ' then 4, so the newest scan always carries half the weight.
            If CleanFile.ModeFFT = 1 Then
                If j = 1 Then
                    For sa = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                        BaseYp3(sa) = BaseYp3(sa) + CleanFile.FFT_BaseYp(sa)
                    Next
                End If
                If j > 1 Then
                    For sa = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                        BaseYp3(sa) = (BaseYp3(sa) + CleanFile.FFT_BaseYp(sa)) / 2
                    Next
                End If
            End If
            ' Peak-hold mode keeps the largest value seen per bin and writes it back into
            ' FFT_BaseYp after every scan.
            If CleanFile.ModeFFT = 0 Then
                For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                    If CleanFile.FFT_BaseYp(iY) > BaseYp3_Accum(iY) Then            ' Accumulate
                        BaseYp3_Accum(iY) = CleanFile.FFT_BaseYp(iY)
                    End If
                Next
                For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)                        ' Close FFT and  Accumulate 
                    CleanFile.FFT_BaseYp(iY) = BaseYp3_Accum(iY)
                Next
            End If
            Me.prFFT.Value = Me.prFFT.Value + 1
        Next
        EoFFTClose(Semifft)
        Semifft = 0
        Me.prFFT.Visible = False
        ' The averaged buffer is copied over the last scan's values; bins 0, 1 and the top bin
        ' keep the last scan's values.
        If CleanFile.ModeFFT = 1 Then
            For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                CleanFile.FFT_BaseYp(iY) = BaseYp3(iY)
            Next
        End If
        ' Converts amplitude to dB relative to MaxB_y for indices 1 to FFTSIZE/2 - 1; an amplitude
        ' ten times MaxB_y gives 20. A zero amplitude gives negative infinity as a Double rather
        ' than an error.
        For ii = 2 To CleanFile.FFTSIZE / 2
            Dim dBd As Double = (CleanFile.FFT_BaseYp(ii - 1) / PublicSettings.MaxB_y)
            CleanFile.BaseYp(ii - 1) = (20 * Math.Log10(dBd))
            ' A strict > keeps the first index of a tied maximum as PicPos.
            If CleanFile.FFT_BaseYp(ii - 1) > MaxB Then
                MaxB = CleanFile.FFT_BaseYp(ii - 1)
                CleanFile.PicPos = ii - 1
            End If
            ' BaseXpArray holds log10 of the bin number from index 2 upward, for a logarithmic
            ' frequency axis.
            CleanFile.BaseXpArray(ii) = Math.Log10(ii)
            Me.prFFT.Value = ii
        Next
        ' The minimum search skips index 1, which the peak search includes.
        For ii = 2 To (CleanFile.FFTSIZE / 2) - 1
            If CleanFile.FFT_BaseYp(ii) < MinB Then
                MinB = CleanFile.FFT_BaseYp(ii)
                MinP = ii
            End If
        Next
        CleanFile.StartPlot = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        CleanFile.PicPos = CleanFile.PicPos
        FileClose(iFile1)
        FileClose(iFile2)
        ' Peak and minimum dB values use the same formula as BaseYp.
        CleanFile.MaxdB_val = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        CleanFile.MindB_val = (20 * Math.Log10(CleanFile.FFT_BaseYp(MinP) / PublicSettings.MaxB_y))
        ' This equals MaxdB_val - MindB_val + 5: a peak at 0 and a minimum at -60 give a range of
        ' 65.
        CleanFile.PlotRange = CleanFile.MindB_val * -1 - CleanFile.MaxdB_val * -1 + 5
        CleanFile.PicdB_value = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        ' With the 1e-9 factor, a Time_Range_val of 100 gives dF = 1e7. MaxF is then 512/2 * 1e7 *
        ' 1e-6 = 2560 for 512 samples.
        CleanFile.dF = (1 / ((Time_Range_val) * (10 ^ (-9))))
        CleanFile.MaxF = Sp_SamplesLoc / 2 * CleanFile.dF * (10 ^ (-6))
        ' The peak bin is scaled linearly across UsfulDFT - 1 bins: PicPos 51 with MaxF 2560 and
        ' UsfulDFT 256 gives 512.
        CleanFile.PicHz = CleanFile.PicPos * CleanFile.MaxF / (CleanFile.UsfulDFT - 1)

        Dim HBSI As Integer = 2
        Dim FF As Int16 = CleanFile.FFTSIZE
        Dim InputStamp As Integer = -1
        Dim int_tx_st As Integer = 0
        Dim int_rc_st As Integer = 0
        Dim QS_Val As Integer = 10
        Dim nColor1 As Integer = 130
        Dim FFT_MaxF1 As Double = 0                  ' Defined at 0 in All Case
        Dim FFT_PRF As Double = 0                          'Scans
        ' A second handle is opened with fixed settings and closed further down without any
        ' transform being run on it.
        HandleFFT = EoFFTInit(HBSI, FF, InputStamp, int_tx_st, int_rc_st, QS_Val, nColor1, FFT_MaxF1, FFT_PRF, CountCur2)
        CleanFile.Xlin = True

        ' Clearing PartFFT makes the next GetFFT_Data call use the default path again unless a
        ' caller sets it.
        CleanFile.PartFFT = False

        ' Repainting the waterfall picks up the new CleanFile spectrum values.
        picWattefall.Invalidate()

        Me.Cursor = System.Windows.Forms.Cursors.Default
        EoFFTClose(Semifft)
        EoFFTClose(HandleFFT)
        Semifft = 0
        HandleFFT = 0
        ' Work buffers are shrunk to one element before forcing a collection, so the large arrays
        ' can be reclaimed.
        ReDim CleanFile.Data(0)
        ReDim CleanFile.Imag(0)
        ReDim BaseYp3(0)
        ReDim BaseYp3_Accum(0)
        CountCur2 = 0
        NRow = 0
        ReDim SWORD(0)
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Exit Sub
' The error path only closes both files and restores the UI; CleanFile keeps whatever was computed
' before the failure.
FullFFT_Error:
        FileClose(iFile1)
        FileClose(iFile2)
        Me.prFFT.Visible = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' The full in-memory path runs only when FastFFT is 1 and no sample window is requested; every
    ''' other combination goes to DoFastFFT.
    ''' </summary>
    Sub GetFFT_Data()
        If CleanFile.FastFFT = 1 AndAlso CleanFile.PartFFT = False Then
            FullFFT()
        Else
            DoFastFFT()
        End If
    End Sub

    ''' <summary>
    ''' Works in two passes. It first copies selected scans into a temp file in
    ''' PublicSettings.GPR_temp, then transforms that copy. There is no error handler, so exceptions
    ''' propagate to the caller.
    ''' </summary>
    Sub DoFastFFT()
        Dim iFile2 As Int32
        Dim iFile1, Semifft As Integer
        Dim j, i, cou1 As Long
        Dim II As Long
        Dim MaxB, MinB As Single
        Dim MinP As Long
        Dim iY, sa As Long
        Dim CountCur2, NRow As Integer
        Dim jjx As Long
        Dim FileNumPos As Long
        Dim BaseYp2() As Single
        Dim BaseYp3() As Single
        Const Vf = 1
        Dim HandleFFT As Int32
        Dim StatusFFT As Long
        Dim FFT_scans As Long
        Dim s0 As Long = 1
        Dim FILE_END, clEnd As Double
        Dim SamPeFFT As Int16 = Sp_SamplesLoc - 1
        Dim SWORD() As Single
        ReDim SWORD(SamPeFFT)
        Dim FFT_MaxF As Long
        Dim P_Ar As Long
        Dim HnFFT2 As String
        MaxB = -PublicSettings.MaxB_y '-147.5
        MinB = PublicSettings.MaxB_y '17.5

        FFT_scans = 0
        CleanFile.ScansAmount_fft = CleanFile.Scan_End - CleanFile.Scan_Start   'Amount Scans for FFT
        CleanFile.FFTSIZE = 0
        '' Find FFTSIZE
        For jjx = 2 To 16
            P_Ar = 2 ^ jjx                                                ' Freq which us defined as 2^16 = 65536 Th.
            If P_Ar = Sp_SamplesLoc Then
                CleanFile.FFTSIZE = Sp_SamplesLoc
                Exit For
            End If
        Next jjx
        If CleanFile.FFTSIZE = 0 Then
            For jjx = 2 To 16
                P_Ar = 2 ^ jjx
                FFT_MaxF = 2 ^ (jjx + 1)
                If (Sp_SamplesLoc > P_Ar And Sp_SamplesLoc < FFT_MaxF) Then
                    CleanFile.FFTSIZE = FFT_MaxF
                    Exit For
                End If
            Next jjx
        End If

        CleanFile.UsfulDFT = (CleanFile.FFTSIZE / 2)
        ReDim CleanFile.FFT_BaseYp(CleanFile.UsfulDFT)
        ReDim BaseYp2(CleanFile.UsfulDFT)
        ReDim BaseYp3(CleanFile.UsfulDFT)
        ReDim CleanFile.BaseYp(CleanFile.UsfulDFT)
        ReDim CleanFile.BaseXpArray(CleanFile.UsfulDFT)
        Dim TString As String
        CleanFile.FFT_File = My.Computer.FileSystem.GetTempFileName()
        TString = My.Computer.FileSystem.GetName(CleanFile.FFT_File)
        ' The temp name is kept, but the file is moved into the GPR_temp folder and FFT_File
        ' points there.
        HnFFT2 = PublicSettings.GPR_temp & "\" & TString

        File.Move(CleanFile.FFT_File, HnFFT2)
        CleanFile.FFT_File = HnFFT2

        MyTmpFile_val = Me.lblTempF.Text           ' FFT opened and read
        iFile2 = FreeFile()
        iFile1 = FreeFile()
        FileOpen(iFile1, MyTmpFile_val, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        iFile2 = FreeFile()
        FileOpen(iFile2, CleanFile.FFT_File, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        ''' Loading files Data Part with limit SampleS -Samples around 0
        If CleanFile.PartFFT = True Then
            For j = CleanFile.Scan_Start To CleanFile.Scan_End        ''' When  me.Scan_End Scansamount from user Complete array
                FileNumPos = ((j - 1) * (Sp_SamplesLoc + 4) * 4) + 1
                If FileNumPos + ((Sp_SamplesLoc + 4) * 4) > LOF(iFile1) + 1 Then Exit For
                FileGet(iFile1, SWORD, FileNumPos, False)
                For i = 0 To CleanFile.Samp_Start - 1
                    SWORD(i) = 0
                Next
                For i = CleanFile.Samp_End + 1 To Sp_SamplesLoc - 1
                    SWORD(i) = 0
                Next
                ' Each written scan advances s0 by a full record length, so the copy keeps the
                ' source's record stride and the second pass can use the same offset formula.
                FilePut(iFile2, SWORD, s0, False)
                s0 = s0 + (Sp_SamplesLoc + 4) * 4
                FFT_scans = FFT_scans + 1
                CleanFile.FFT_scans = FFT_scans
            Next
        End If
        ''' Loading files Without Data Part
        If CleanFile.FastFFT = 0 AndAlso CleanFile.PartFFT = False Then
            CleanFile.FFT_scans = 0
            If Sp_AmountLoc <= 600 Then
                StatusFFT = 1
            Else
                StatusFFT = Fix(Sp_AmountLoc / 600) + 1
            End If
            For j = CleanFile.Scan_Start To CleanFile.Scan_End Step StatusFFT
                FileNumPos = ((j - 1) * (Sp_SamplesLoc + 4) * 4) + 1
                If FileNumPos + ((Sp_SamplesLoc + 4) * 4) > LOF(iFile1) + 1 Then Exit For
                FileGet(iFile1, SWORD, FileNumPos, False)
                FilePut(iFile2, SWORD, s0, False)
                s0 = s0 + (Sp_SamplesLoc + 4) * 4
                CleanFile.FFT_scans = CleanFile.FFT_scans + 1
            Next
        End If
        ' The source file is closed here; everything below reads only the copy.
        FileClose(iFile1)

        ReDim CleanFile.Data(CleanFile.FFTSIZE)
        ReDim CleanFile.Imag(CleanFile.FFTSIZE)
        Me.prFFT.Maximum = CleanFile.FFT_scans + 1
        Me.prFFT.Minimum = 0
        Me.prFFT.Value = 0

        ' Copied scans are read back from offset 1 in order, whatever their original scan numbers
        ' were.
        For j = 1 To CleanFile.FFT_scans - 1
            Application.DoEvents()

            cou1 = ((j - 1) * (Sp_SamplesLoc + 4) * 4) + 1
            ' The bound is LOF(iFile2) itself, not LOF + 1 as in the first pass.
            If cou1 + ((Sp_SamplesLoc + 4) * 4) > LOF(iFile2) Then Exit For
            FileGet(iFile2, SWORD, cou1, False)
            For i = 0 To Sp_SamplesLoc - 1                                                      ' Increasing samples for speed
                CleanFile.Data(i) = SWORD(i)
            Next
            ' Each scan opens and closes its own transform handle, so no handle outlives one
            ' iteration.
            Semifft = EoFFTInit(2, CleanFile.FFTSIZE, Vf, 0, 0, 1, 130, FILE_END, clEnd, NRow)
            EoFFT(Semifft, CleanFile.Data(1), CleanFile.Imag(1))
            For i = 1 To CleanFile.FFTSIZE / 2
                CleanFile.FFT_BaseYp(i - 1) = (Math.Pow(CleanFile.Data(i) ^ 2 + CleanFile.Imag(i) ^ 2, 0.5)) * 2
            Next
            EoFFTClose(Semifft)
            Semifft = 0
            ' Averaging and peak hold work exactly as in FullFFT, using BaseYp2 and BaseYp3 as the
            ' buffers.
            If CleanFile.ModeFFT = 1 Then
                If j = 1 Then
                    For sa = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                        BaseYp2(sa) = BaseYp2(sa) + CleanFile.FFT_BaseYp(sa)
                    Next
                End If
                If j > 1 Then
                    For sa = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                        BaseYp2(sa) = (BaseYp2(sa) + CleanFile.FFT_BaseYp(sa)) / 2
                    Next
                End If
            End If
            If CleanFile.ModeFFT = 0 Then
                For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                    If CleanFile.FFT_BaseYp(iY) > BaseYp3(iY) Then            ' Accumulate
                        BaseYp3(iY) = CleanFile.FFT_BaseYp(iY)
                    End If
                Next
                For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)                        ' Close FFT and  Accumulate 
                    CleanFile.FFT_BaseYp(iY) = BaseYp3(iY)
                Next
            End If
            Me.prFFT.Value = Me.prFFT.Value + 1
        Next
        If CleanFile.ModeFFT = 1 Then
            For iY = 2 To ((CleanFile.FFTSIZE / 2) - 1)
                CleanFile.FFT_BaseYp(iY) = BaseYp2(iY)
            Next
        End If

        ' The progress bar is reused for the dB pass, with its maximum set to the number of bins.
        Me.prFFT.Maximum = CleanFile.FFTSIZE / 2
        Me.prFFT.Minimum = 0
        Me.prFFT.Value = 0
        For ii = 2 To CleanFile.FFTSIZE / 2
            Application.DoEvents()
            Dim dBd As Double = (CleanFile.FFT_BaseYp(ii - 1) / PublicSettings.MaxB_y)
            CleanFile.BaseYp(ii - 1) = (20 * Math.Log10(dBd))

            If CleanFile.FFT_BaseYp(ii - 1) > MaxB Then
                MaxB = CleanFile.FFT_BaseYp(ii - 1)
                CleanFile.PicPos = ii - 1
            End If
            CleanFile.BaseXpArray(ii) = Math.Log10(ii)
            Me.prFFT.Value = ii
        Next
        Me.prFFT.Visible = False
        For ii = 2 To (CleanFile.FFTSIZE / 2) - 1
            If CleanFile.FFT_BaseYp(ii) < MinB Then
                MinB = CleanFile.FFT_BaseYp(ii)
                MinP = ii
            End If
        Next
        CleanFile.StartPlot = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        CleanFile.PicPos = CleanFile.PicPos
        FileClose(iFile2)
        CleanFile.MaxdB_val = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        CleanFile.MindB_val = (20 * Math.Log10(CleanFile.FFT_BaseYp(MinP) / PublicSettings.MaxB_y))
        CleanFile.PlotRange = CleanFile.MindB_val * -1 - CleanFile.MaxdB_val * -1 + 5
        CleanFile.PicdB_value = (20 * Math.Log10(CleanFile.FFT_BaseYp(CleanFile.PicPos) / PublicSettings.MaxB_y))
        CleanFile.dF = (1 / ((Time_Range_val) * (10 ^ (-9))))
        CleanFile.MaxF = Sp_SamplesLoc / 2 * CleanFile.dF * (10 ^ (-6))
        CleanFile.PicHz = CleanFile.PicPos * CleanFile.MaxF / (CleanFile.UsfulDFT - 1)

        Dim HBSI As Integer = 2
        Dim FF As Int16 = CleanFile.FFTSIZE
        Dim InputStamp As Integer = -1
        Dim int_tx_st As Integer = 0
        Dim int_rc_st As Integer = 0
        Dim QS_Val As Integer = 10
        Dim nColor1 As Integer = 130
        Dim FFT_MaxF1 As Double = 0                  ' Defined at 0 in All Case
        Dim FFT_PRF As Double = 0                          'Scans
        HandleFFT = EoFFTInit(HBSI, FF, InputStamp, int_tx_st, int_rc_st, QS_Val, nColor1, FFT_MaxF1, FFT_PRF, CountCur2)
        EoFFTClose(HandleFFT)
        EoFFTClose(Semifft)
        CleanFile.Xlin = True
        CleanFile.PartFFT = False

        picWattefall.Invalidate()

        Me.Cursor = System.Windows.Forms.Cursors.Default
        Semifft = 0
        HandleFFT = 0
        ReDim CleanFile.Data(0)
        ReDim CleanFile.Imag(0)
        ReDim BaseYp2(0)
        ReDim BaseYp3(0)
        CountCur2 = 0
        NRow = 0
        ReDim SWORD(0)
        ' The peak frequency is shown in lblPFr and copied into PublicSettings.PFreqV.
        Me.lblPFr.Text = CleanFile.PicHz
        PublicSettings.PFreqV = CleanFile.PicHz                                                 ' to Public  - for CutWigg
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Puts HS or HS_Wigg under the picture depending on lblWigg, stores the picture bounds in the
    ''' Bsc_ fields and rebuilds the rulers.
    ''' </summary>
    Private Sub picWattefall_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picWattefall.Resize
        ' Show Wigg at bottom - check form settings
        ' if Wigg = 0 - Matrix report  - normal
        PublicSettings.BscWigg = lblWigg.Text
        ' A lblWigg text that cannot convert raises an error here, before any layout change.
        If PublicSettings.BscWigg = 0 Then
            Me.HS.Width = Me.picWattefall.Width
            Me.HS.Top = Me.picWattefall.Top + Me.picWattefall.Height + 2
            Me.HS.Height = 15
            Me.HS.Visible = True
            Me.HS_Wigg.Visible = False
        Else
            Me.HS_Wigg.Width = Me.picWattefall.Width
            Me.HS_Wigg.Top = Me.picWattefall.Top + Me.picWattefall.Height + 5
            Me.HS_Wigg.Height = 15
            Me.HS_Wigg.Visible = True
            Me.HS.Visible = False
        End If
        ' These bounds are stored before UpdateRulers runs.
        Bsc_left = Me.picWattefall.Left
        Bsc_top = Me.picWattefall.Top
        Bsc_Height = Me.picWattefall.Height
        Bsc_Width = Me.picWattefall.Width
        Call UpdateRulers()
    End Sub

    Private Sub HS_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HS.ValueChanged
        ' Any error during the repaint request is swallowed, so scrolling never raises.
        On Error GoTo labl0
        Me.G_Ruler.Invalidate()
        Exit Sub
labl0:
    End Sub

    ''' <summary>
    ''' Ruler spacing follows the current scan range: a 800-pixel picture gives major steps of 80
    ''' and minor steps of 8, and ScansBscan_10 is one tenth of the visible scans.
    ''' </summary>
    Sub ZoomGRuller()
        ScansBscan_10 = (CleanFile.Scan_End - CleanFile.Scan_Start) / 10          '' for Ruler
        GW = picWattefall.Width
        StepXg = GW / 10
        MinStepG = StepXg / 10
        MinorStep_Left = KofG_left / 10
        MinorStep_R = KofG_Right / 10
        G_Ruler.Width = picWattefall.Width
        Me.lblScan_Show.Text = CleanFile.Scan_End - CleanFile.Scan_Start
        lblScanStart.Text = CleanFile.Scan_Start
        G_Ruler.Invalidate()
    End Sub

    Public Sub UpdateRulers()
        textStyle_Left = FontStyle.Regular
        ' A scan-per-metre label of 0 is replaced by 1, and SP_ScansMeter_loc is reset, before any
        ' ruler is drawn.
        If PublicSettings.GSet = 0 Then
            If CDbl(lblScMet.Text) = 0 Then
                lblScMet.Text = 1
                SP_ScansMeter_loc = 0                    ''F1
                PublicSettings.GSet = 0
            End If
        End If
        ' Unlike ZoomGRuller, the scan step here comes from ScansBscanLoc rather than Scan_End -
        ' Scan_Start.
        ScansBscan_10 = ScansBscanLoc / 10          '' for Ruler
        GW = picWattefall.Width
        StepXg = GW / 10
        MinStepG = StepXg / 10
        MinorStep_Left = KofG_left / 10
        MinorStep_R = KofG_Right / 10
        G_Ruler.Width = picWattefall.Width
        ' Refresh paints the rulers at once; Invalidate then queues another paint.
        G_Ruler.Refresh() : Ruler_Left.Refresh() : Ruler_Right.Refresh()
        G_Ruler.Invalidate() : Ruler_Left.Invalidate() : Ruler_Right.Invalidate()
        Pal_Ruller.Invalidate()
        SplitContainer1.Refresh()
    End Sub

    Private Sub ShowLabels()
    End Sub

    Sub CalculateForZoom()
        CalculateTimeRange()

        ' The block runs only when LSetLoc or RSetLoc is 0; otherwise this routine only
        ' recalculates the time range.
        If LSetLoc = 0 Or RSetLoc = 0 Then   '' if Depth not fdefined
            Me.BackColor = Drawing.Color.Blue
            ' With DConst_val 9 the coefficient is 0.3 / (2 * 3) = 0.05, and a RangeValue of 100
            ' gives Dp = 5.
            DepthCoff = 0.3 / (2 * (DConst_val ^ (0.5)))
            Dim Dp As Single = PublicSettings.RangeValue * DepthCoff
            lblDepthCoff.Text = DepthCoff

            ' Unit codes 0 to 3 keep Dp or scale it by factors that match metres to centimetres,
            ' feet and inches. Any other code leaves Dep unchanged.
            If Un_dpLoc = 0 Then                     '' m - Any scale
                PublicSettings.Dep = Dp
            End If
            If Un_dpLoc = 1 Then
                PublicSettings.Dep = Dp * 100
            End If
            If Un_dpLoc = 2 Then
                PublicSettings.Dep = Dp * 3.2808399
            End If
            If Un_dpLoc = 3 Then
                PublicSettings.Dep = Dp * 39.3700787
            End If
            lblDepZoom.Text = PublicSettings.Dep
            RecalculateDepth()
        End If
    End Sub

    ''' <summary>
    ''' Parses lblDconst first, so non-numeric label text raises here before Dep is touched.
    ''' </summary>
    Sub CalculateDapthValue()
        DConst_val = CSng(lblDconst.Text)

        ' Uses Time_Range_val directly: 100 with DConst_val 4 gives 100 * 0.3 / 4 = 7.5. Only Dep
        ' is set; no label or RecalculateDepth call follows.
        Dim Dp As Single = Time_Range_val * 0.3 / (2 * (DConst_val ^ (0.5)))
        If Un_dpLoc = 0 Then                     '' m - Any scale
            PublicSettings.Dep = Dp
        End If
        If Un_dpLoc = 1 Then
            PublicSettings.Dep = Dp * 100
        End If
        If Un_dpLoc = 2 Then
            PublicSettings.Dep = Dp * 3.2808399
        End If
        If Un_dpLoc = 3 Then
            PublicSettings.Dep = Dp * 39.3700787
        End If
    End Sub

End Class
