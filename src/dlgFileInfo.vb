''' <summary>
''' Shows a read-only summary of the open file's metadata in a dialog. The Load handler fills the
''' name, folder, size, creation stamp and a scaled sample-rate string from shared globals. It
''' copies text and counters from the MainForm held in SelectedFormTag, then calls LoadList, which
''' runs one loader per true format flag to fill ListBox1 and set which labels are shown. The file's
''' read-only attribute is checked last, so its label and the disabled text box win over the
''' loaders' settings.
''' </summary>
Public Class dlgFileInfo
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult lets a ShowDialog caller see OK before the form closes.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Built in the Load handler before LoadList, because Load_DztList and Load_Segy print it.
    ''' </summary>
    Private SampleRateShow As String
    ''' <summary>
    ''' Copy of DConst taken as the list loads, beside the value shown in txtDC.
    ''' </summary>
    Private clonDC As Single
    Private Is_ReadOnly As Boolean
    ''' <summary>
    ''' Text box content captured right after it is copied from MainForm, before any loader runs.
    ''' </summary>
    Private text_str As String

    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim SelectedForm As MainForm

        Me.Cursor = Cursors.Default
        lblFN.Text = My.Computer.FileSystem.GetName(OpenFileName)
        lblFD.Text = My.Computer.FileSystem.GetParentPath(OpenFileName)
        lblFS.Text = Sp_Size & " bytes"
        ' Joins the separate date and time parts with no zero padding.
        lblCreated.Text = DayM & " " & MonthM & " " & YearM & ", " & HourM & ":" & MinM & ":" & SekM
        Text_length = 0
        TextBox1.Text = ""

        Dim Fsamp As Double = Sp_SampleRate

        ' The Hz text is the default; each later test only overwrites it. For 2,500,000 Hz the kHz
        ' branch first gives "2500.00 kHz", then the MHz branch replaces it with "2.50 MHz". For
        ' 500 Hz the text stays "500.00 Hz".
        SampleRateShow = Format(Fsamp, "##0.00") & " Hz"

        If Fsamp >= 1000.0 Then
            Dim Fs1 As Single = Fsamp * 0.001
            ' Format to display 2 numbers after the decimal point
            SampleRateShow = Format(Fs1, "##0.00") & " kHz"
        End If

        If Fsamp >= 1000000.0 Then
            Dim Fs2 As Single = Fsamp * 0.000001
            ' Format to display 2 numbers after the decimal point
            SampleRateShow = Format(Fs2, "##0.00") & " MHz"
        End If
        ListBox1.Items.Clear()
        TextBox1.Text = ""
        ' If the tag is not a MainForm, the text box stays empty and the marker, scan and mark
        ' globals keep their earlier values.
        If TypeOf SelectedFormTag Is MainForm Then
            SelectedForm = SelectedFormTag
            TextBox1.Text = Trim(SelectedForm.txtText.Text)
            MarkerAmount = SelectedForm.lblMarkerAm.Text
            Sp_Amount = SelectedForm.lblAmScans.Text
            MetrMark = SelectedForm.lblMetrMark.Text
        End If
        text_str = TextBox1.Text
        ' The loaders read SampleRateShow and the counters set above, so this call must follow
        ' them.
        LoadList()
        Is_ReadOnly = False
        Label7.Text = ""
        TextBox1.Enabled = True
        Dim attr As System.IO.FileAttributes
        attr = System.IO.File.GetAttributes(OpenFileName)
        ' Masks the attribute flags so other bits such as Archive don't affect the test.
        If (attr And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            Label7.Text = "Read Only file"
            Label7.Visible = True
            Is_ReadOnly = True
            TextBox1.Enabled = False
        End If

    End Sub

    ' Load List
    Private Sub LoadList()
        txtDC.Text = DConst
        clonDC = DConst

        ' The flags are tested one after another, not as exclusive cases. If more than one is
        ' true, each loader runs in this order. Only the DZT and GSF loaders clear the list first.
        If IsDzt_File Then
            Load_DztList()
        End If

        If IsSensors_File Then
            Load_Sensors()
        End If

        If IsMala_File Then
            Load_malo()
        End If

        If IsSegy_File Then
            Load_Segy()
        End If

        If IsGSF_File Then
            Load_GSF()
        End If
    End Sub

    Private Sub Load_GSF()
        Dim SelectedForm As MainForm
        If TypeOf SelectedFormTag Is MainForm Then

            SelectedForm = SelectedFormTag
            TextBox1.Text = SelectedForm.txtText.Text
            MarkerAmount = SelectedForm.lblMarkerAm.Text
            Sp_Amount = SelectedForm.lblAmScans.Text
            Sp_Samples = SelectedForm.lblSampl.Text

            Time_Range = SelectedForm.lblRange.Text
            Sp_Pos = SelectedForm.lblPos.Text

            SP_ScansMeter = SelectedForm.lblScMet.Text
            SP_ScansSecond = SelectedForm.lblScanSec.Text

            StGain_info = SelectedForm.lblGStart.Text
            EndGain_info = SelectedForm.lblGEnd.Text
            BGR_info = SelectedForm.lblBackGr.Text
            MarkerAmount = SelectedForm.lblMarkerAm.Text
            SystemU = SelectedForm.lblSystemU.Text

            ListBox1.Items.Clear()
            ListBox1.Visible = True
            Label6.Visible = True

            Label7.Visible = False
            txtDC.Visible = True
            Me.Height = 450

            lblCreated.Text = GSF_Created
            lblCreated.Visible = True
            Label3.Visible = True
            TextBox1.Visible = True
            Label5.Visible = True

            SP_System = SelectedForm.lblSystem.Text

            ' Codes 0, 10, 11 and 12 replace the system text. Any other code keeps the text copied
            ' from lblSystemU.
            If SP_System = 0 Then
                SystemU = "CobraLocator"
            End If

            If SP_System = 10 Then
                SystemU = "from dzt file"
            End If

            If SP_System = 11 Then
                SystemU = "from rd3 file"
            End If

            If SP_System = 12 Then
                SystemU = "from dt1 file"
            End If

            ListBox1.Items.Add("System : " & SystemU)
            ListBox1.Items.Add("Samples/scan : " & Sp_Samples)
            ListBox1.Items.Add("Bits per data word : 16")
            ListBox1.Items.Add("Range(ns) : " & Format(Time_Range, "##.#") & " ns")
            ListBox1.Items.Add("Amount of scans : " & Sp_Amount)
            ListBox1.Items.Add("Position (ns) : " & Sp_Pos)
            Dim sMetr As Single
            ' Divides scans per meter by the skip ratio. For example, 100 with ScansBscanGSkip 2
            ' and ScansBscan 1 gives 50. Fix then drops the fraction toward zero.
            sMetr = SP_ScansMeter / (ScansBscanGSkip / ScansBscan)

            ' The line is left out when the rate is zero.
            If SP_ScansMeter <> 0 Then
                ListBox1.Items.Add("Scans/meter : " & Fix(sMetr))
            End If
            If SP_ScansSecond <> 0 Then
                ListBox1.Items.Add("Scans/sec. : " & SP_ScansSecond)
            End If
            ListBox1.Items.Add("Start Gain (dB) : " & StGain_info)
            ListBox1.Items.Add("End Gain (dB) : " & EndGain_info)
            ListBox1.Items.Add("Stack : " & gprStack)
            ListBox1.Items.Add("Subtracted  Background : " & BGR_info)
            ListBox1.Items.Add("Amount of Markers :" & MarkerAmount)
            ' A zero filter frequency is shown as N/A instead of 0.
            If HP_fr = 0 Then
                ListBox1.Items.Add("HP IIR (MHz): N/A")
            Else
                ListBox1.Items.Add("HP IIR (MHz): " & HP_fr)
            End If
            If LP_fr = 0 Then
                ListBox1.Items.Add("LP IIR (MHz): N/A")
            Else
                ListBox1.Items.Add("LP IIR (MHz): " & LP_fr)
            End If

            Label8.Text = "Amount of scans : " & Sp_Amount
            txtDC.Text = DConst
        End If
    End Sub

    Private Sub Load_DztList()
        ListBox1.Items.Clear()
        ListBox1.Visible = True
        Label6.Visible = True

        Label7.Visible = False
        txtDC.Visible = True
        Me.Height = 450

        lblCreated.Visible = True
        Label3.Visible = True
        TextBox1.Visible = True
        Label5.Visible = True
        ListBox1.Items.Add("Samples/scan : " & Sp_Samples)
        ListBox1.Items.Add("Bits per data word : " & Sp_bits)
        ListBox1.Items.Add("Scans/second : " & SP_ScansSecond)
        Dim sMetr As Single
        sMetr = SP_ScansMeter / (ScansBscanGSkip / ScansBscan)
        ListBox1.Items.Add("Scans/meter : " & Fix(sMetr))

        ' Shows the inverse of MetrMark cut to a whole number. For example, 0.25 gives 4.
        ListBox1.Items.Add("Units/mark :" & Fix(1 / MetrMark))
        ListBox1.Items.Add("Range(ns) : " & Format(Time_Range, "##.#") & " ns")

        ListBox1.Items.Add("Sample Rate(Hz) : " & SampleRateShow)
        ListBox1.Items.Add("Amount of scans : " & Sp_Amount)
        ListBox1.Items.Add("Position (ns) : " & Sp_Pos)

        ' When DontShowGain is set, both the range gain and the stacking lines are left out.
        If DontShowGain = False Then

            If RangeGainIndex >= 1 Then

                txtRG.Text = ""

                ' RGArray is read from index 1 up to RangeGainIndex, and txtRG serves as the join
                ' buffer. Gains 10 and 20 give "  10 dB,  20 dB," with a trailing comma.
                For v As Short = 1 To RangeGainIndex
                    txtRG.Text = txtRG.Text & "  " & RGArray(v) & " dB,"
                Next v

                ListBox1.Items.Add("Range Gain : " & txtRG.Text)

            End If

            ListBox1.Items.Add("Stacking : " & Stacking)

        End If

        Label8.Text = "Amount of scans : " & Sp_Amount

    End Sub

    Private Sub Load_Sensors()
        lblCreated.Visible = False
        Label3.Visible = False
        Label5.Visible = False
        TextBox1.Visible = True
        Label7.Visible = False

        Me.Height = 450

        ' The list is not cleared here, so lines are appended to whatever earlier loaders added.
        If Not HD_here Then
            ListBox1.Items.Add("Points/trace : " & ss_samples)
            ListBox1.Items.Add("Total Time Window (ns): " & Format(Time_Range, "##.#"))
            ListBox1.Items.Add("Number of traces : " & Sp_Amount)
        End If

        ' With a header file present, its lines are listed as they stand in place of the computed
        ' values.
        If HD_here Then
            Dim pr_search As System.IO.StreamReader
            pr_search = New System.IO.StreamReader(OpenFileRealPath_hd)
            Dim t As String
            While pr_search.Peek() <> -1
                t = pr_search.ReadLine
                ' In VB, an empty string is equal to Nothing, so this test skips blank lines.
                If t <> Nothing Then
                    ListBox1.Items.Add(t)
                End If
            End While
            ' The reader is closed only after the loop ends.
            pr_search.Close()

        End If

        Label8.Text = "Amount of traces : " & Sp_Amount
    End Sub

    Private Sub Load_malo()

        lblCreated.Visible = False
        Label3.Visible = False
        Label5.Visible = False
        ' The line above hides Label5 and this line shows it again, so it ends up visible.
        Label5.Visible = True
        TextBox1.Visible = True

        Label6.Visible = True
        txtDC.Visible = True


        Label7.Visible = False

        Me.Height = 450

        Dim read1 As System.IO.StreamReader
        read1 = New System.IO.StreamReader(OpenFileRealPath_rd)
        Dim input1 As String
        input1 = ""
        Dim line As String
        line = ""
        ' Peek returns -1 at end of stream. Every line is added, blank ones included, unlike the
        ' sensors loader.
        While read1.Peek() <> -1
            line = read1.ReadLine
            ListBox1.Items.Add(line)
        End While
        read1.Close()

        Label8.Text = "Amount of traces : " & Sp_Amount
    End Sub

    Private Sub Load_Segy()
        lblCreated.Visible = False
        Label3.Visible = False
        Label5.Visible = False
        Label5.Visible = True
        TextBox1.Visible = True

        Label7.Visible = False

        Dim sMetr As Single
        ' Same skip-ratio scaling as the other loaders, but it is not cut to a whole number.
        sMetr = SP_ScansMeter / (ScansBscanGSkip / ScansBscan)

        Label6.Visible = True
        txtDC.Visible = True
        ListBox1.Items.Add("Number of samples in Data Block : " & sys_samples)
        ListBox1.Items.Add("Sample Rate(Hz) : " & SampleRateShow)

        ListBox1.Items.Add("Number of traces : " & Sp_Amount)
        ' The "#.#" format keeps one decimal. For example, 12.34 shows as "12.3".
        ListBox1.Items.Add("Scans per unit :" & Format(sMetr, "#.#"))

        ' Unlike the other loaders, this one leaves the dialog height unchanged.
        Label8.Text = "Amount of traces : " & Sp_Amount
    End Sub

End Class
