Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblBits As System.Windows.Forms.Label
    Friend WithEvents lblSampl As System.Windows.Forms.Label
    Friend WithEvents lblLPIIR As System.Windows.Forms.Label
    Friend WithEvents lblHPIIR As System.Windows.Forms.Label
    Friend WithEvents lblAmScans As System.Windows.Forms.Label
    Friend WithEvents lblSampRate As System.Windows.Forms.Label
    Friend WithEvents lblDconst As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents lblScanSec As System.Windows.Forms.Label
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents lblStack As System.Windows.Forms.Label
    Friend WithEvents lblHPFR As System.Windows.Forms.Label
    Friend WithEvents lblLPFR As System.Windows.Forms.Label
    Friend WithEvents lblTempF As System.Windows.Forms.Label
    Friend WithEvents lblTempSize As System.Windows.Forms.Label
    Friend WithEvents lblIsFile As System.Windows.Forms.Label
    Friend WithEvents lblChan As System.Windows.Forms.Label
    Friend WithEvents lblmin_y As System.Windows.Forms.Label
    Friend WithEvents lblMaxB_y As System.Windows.Forms.Label
    Friend WithEvents lblSec As System.Windows.Forms.Label
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents lblHour As System.Windows.Forms.Label
    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents lblOpenFile As System.Windows.Forms.Label
    Friend WithEvents lblAmountP As System.Windows.Forms.Label
    Friend WithEvents lstGain As System.Windows.Forms.ListBox
    Friend WithEvents lblAscan As System.Windows.Forms.Label
    Friend WithEvents lblHS As System.Windows.Forms.Label
    Public WithEvents HS As System.Windows.Forms.HScrollBar
    Friend WithEvents picVit As System.Windows.Forms.PictureBox
    Friend WithEvents lblPlayBack As System.Windows.Forms.Label
    Friend WithEvents lblTsize As System.Windows.Forms.Label
    Friend WithEvents Ruler_Left As System.Windows.Forms.PictureBox
    Friend WithEvents G_Ruler As System.Windows.Forms.PictureBox
    Friend WithEvents lblScMet As System.Windows.Forms.Label
    Friend WithEvents lblRRuler As System.Windows.Forms.Label
    Friend WithEvents lblDRF As System.Windows.Forms.Label
    Friend WithEvents lblPalette As System.Windows.Forms.Label
    Friend WithEvents lblNoPath As System.Windows.Forms.Label
    Friend WithEvents lblW_l_c_B As System.Windows.Forms.Label
    Friend WithEvents lblW_l_c_R As System.Windows.Forms.Label
    Friend WithEvents lblW_l_c_G As System.Windows.Forms.Label
    Friend WithEvents lblW_b_c_B As System.Windows.Forms.Label
    Friend WithEvents lblW_b_c_G As System.Windows.Forms.Label
    Friend WithEvents lblW_b_c_R As System.Windows.Forms.Label
    Friend WithEvents lblW_Spn As System.Windows.Forms.Label
    Friend WithEvents lblW_a As System.Windows.Forms.Label
    Friend WithEvents lblW_ch As System.Windows.Forms.Label
    Friend WithEvents lblGRuller As System.Windows.Forms.Label
    Friend WithEvents lblRST As System.Windows.Forms.Label
    Friend WithEvents lblGST As System.Windows.Forms.Label
    Friend WithEvents lblLST As System.Windows.Forms.Label
    Friend WithEvents lblSelColor As System.Windows.Forms.Label
    Friend WithEvents Ruler_Right As System.Windows.Forms.PictureBox
    Friend WithEvents lstPath As System.Windows.Forms.ListBox
    Friend WithEvents lblUR As System.Windows.Forms.Label
    Friend WithEvents lblMarkerAm As System.Windows.Forms.Label
    Friend WithEvents lbldistans As System.Windows.Forms.Label
    Friend WithEvents lblMBi As System.Windows.Forms.Label
    Friend WithEvents lblBackGr As System.Windows.Forms.Label
    Friend WithEvents lblPos As System.Windows.Forms.Label
    Friend WithEvents lblGPs As System.Windows.Forms.Label
    Friend WithEvents lblSystem As System.Windows.Forms.Label
    Friend WithEvents lstSampl As System.Windows.Forms.ListBox
    Friend WithEvents lblPFr As System.Windows.Forms.Label
    Friend WithEvents lblLoad As System.Windows.Forms.Label
    Friend WithEvents picWattefall As System.Windows.Forms.PictureBox
    Friend WithEvents lblZoom As System.Windows.Forms.Label
    Friend WithEvents lblRV As System.Windows.Forms.Label
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents lblEnd_Samp As System.Windows.Forms.Label
    Friend WithEvents lblStart_samp As System.Windows.Forms.Label
    Friend WithEvents lblScan_Show As System.Windows.Forms.Label
    Friend WithEvents lblScanStart As System.Windows.Forms.Label
    Friend WithEvents lblDoZoom As System.Windows.Forms.Label
    Friend WithEvents lblWigg As System.Windows.Forms.Label
    Friend WithEvents lblDepthCoff As System.Windows.Forms.Label
    Friend WithEvents lstRange As System.Windows.Forms.ListBox
    Friend WithEvents lblDep As System.Windows.Forms.Label
    Friend WithEvents lblAmSD As System.Windows.Forms.Label
    Friend WithEvents lblLstAm As System.Windows.Forms.Label
    Friend WithEvents lblWiggVal As System.Windows.Forms.Label
    Friend WithEvents lblChop As System.Windows.Forms.Label
    Public WithEvents HS_Wigg As System.Windows.Forms.HScrollBar
    Friend WithEvents lblProV As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Pal_Ruller As System.Windows.Forms.PictureBox
    Friend WithEvents lblDepZoom As System.Windows.Forms.Label
    Friend WithEvents lstScansB As System.Windows.Forms.ListBox
    Friend WithEvents lblScansBscanGSkip As System.Windows.Forms.Label
    Friend WithEvents picPal2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblxd As System.Windows.Forms.Label
    Friend WithEvents lblLayerMethod As System.Windows.Forms.Label
    Friend WithEvents lblLPointCounter As System.Windows.Forms.Label
    Friend WithEvents lblDoLayers As System.Windows.Forms.Label
    Friend WithEvents lblLSamN As System.Windows.Forms.Label
    Friend WithEvents lblLTrNr As System.Windows.Forms.Label
    Friend WithEvents lblS_do As System.Windows.Forms.Label
    Friend WithEvents lblTr_do As System.Windows.Forms.Label
    Friend WithEvents chLayers As System.Windows.Forms.CheckBox
    Friend WithEvents lblStartEditLayer As System.Windows.Forms.Label
    Friend WithEvents lblCleanLayer As System.Windows.Forms.Label
    Friend WithEvents lblInterp As System.Windows.Forms.Label
    Friend WithEvents lblSBrD As System.Windows.Forms.Label
    Friend WithEvents lblProz As System.Windows.Forms.Label
    Friend WithEvents lblTracesComp As System.Windows.Forms.Label
    Friend WithEvents lblSelectedSamp As System.Windows.Forms.Label
    Friend WithEvents lblLayerLastTrace As System.Windows.Forms.Label
    Friend WithEvents lblAmpVal As System.Windows.Forms.Label
    Friend WithEvents lblLayerG_color As System.Windows.Forms.Label
    Friend WithEvents lblLayerB_color As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents prFFT As System.Windows.Forms.ProgressBar
    Friend WithEvents lblLayersPoints As System.Windows.Forms.Label
    Friend WithEvents lblGStart As System.Windows.Forms.Label
    Friend WithEvents lblGEnd As System.Windows.Forms.Label
    Friend WithEvents lblUSEGPS As System.Windows.Forms.Label
    Friend WithEvents lblSystemU As System.Windows.Forms.Label
    Friend WithEvents lblScansBscan As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblTrN As System.Windows.Forms.Label
    Friend WithEvents lblPathLon As System.Windows.Forms.Label
    Friend WithEvents lblPathLat As System.Windows.Forms.Label
    Friend WithEvents lblPathE As System.Windows.Forms.Label
    Friend WithEvents lblPathN As System.Windows.Forms.Label
    Friend WithEvents lblGPSN As System.Windows.Forms.Label
    Friend WithEvents lblMarkV As System.Windows.Forms.Label
    Friend WithEvents lblDMo As System.Windows.Forms.Label
    Friend WithEvents lblNgr As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblB_m As System.Windows.Forms.Label
    Friend WithEvents lblG_m As System.Windows.Forms.Label
    Friend WithEvents lblR_m As System.Windows.Forms.Label
    Friend WithEvents lblAmWig As System.Windows.Forms.Label
    Friend WithEvents lblDrawGPS_Markers As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.picWattefall = New System.Windows.Forms.PictureBox()
        Me.Ruler_Left = New System.Windows.Forms.PictureBox()
        Me.Ruler_Right = New System.Windows.Forms.PictureBox()
        Me.G_Ruler = New System.Windows.Forms.PictureBox()
        Me.HS = New System.Windows.Forms.HScrollBar()
        Me.HS_Wigg = New System.Windows.Forms.HScrollBar()
        Me.prFFT = New System.Windows.Forms.ProgressBar()
        Me.picPal2 = New System.Windows.Forms.PictureBox()
        Me.Pal_Ruller = New System.Windows.Forms.PictureBox()
        Me.lstGain = New System.Windows.Forms.ListBox()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.lblRRuler = New System.Windows.Forms.Label()
        Me.lblDRF = New System.Windows.Forms.Label()
        'The per-window store: hidden labels holding this window's copy of the reader's values
        Me.lblTempF = StoreLabel("")
        Me.lblSampl = StoreLabel("0")
        Me.lblAmScans = StoreLabel("0")
        Me.lblRange = StoreLabel("0")
        Me.lblMaxB_y = StoreLabel("0")
        Me.lblmin_y = StoreLabel("0")
        Me.lblBits = StoreLabel("0")
        Me.lblTempSize = StoreLabel("0")
        Me.lblTsize = StoreLabel("0")
        Me.lblScansBscan = StoreLabel("0")
        Me.lblScansBscanGSkip = StoreLabel("0")
        Me.lblWigg = StoreLabel("0")
        Me.lblAscan = StoreLabel("0")
        Me.lblPlayBack = StoreLabel("0")
        Me.lblScMet = StoreLabel("0")
        Me.lblDconst = StoreLabel("0")
        Me.lblScanSec = StoreLabel("0")
        Me.lblPos = StoreLabel("0")
        Me.lblSampRate = StoreLabel("0")
        Me.lblStack = StoreLabel("0")
        Me.lblHPFR = StoreLabel("0")
        Me.lblLPFR = StoreLabel("0")
        Me.lblChan = StoreLabel("0")
        Me.lblMarkerAm = StoreLabel("0")
        Me.lblBackGr = StoreLabel("0")
        Me.lblSystem = StoreLabel("0")
        Me.lblSystemU = StoreLabel("")
        Me.lblGPs = StoreLabel("0")
        Me.lbldistans = StoreLabel("0")
        Me.lblGStart = StoreLabel("0")
        Me.lblGEnd = StoreLabel("0")
        Me.lblAmountP = StoreLabel("0")
        Me.lblMetrMark = StoreLabel("0")
        Me.lblMMM = StoreLabel("0")
        Me.lblSma = StoreLabel("0")
        Me.lblOpenFile = StoreLabel("")
        Me.lblNoPath = StoreLabel("")
        Me.lblIsFile = StoreLabel("0")
        Me.lblYear = StoreLabel("0")
        Me.lblMonth = StoreLabel("")
        Me.lblDay = StoreLabel("")
        Me.lblHour = StoreLabel("")
        Me.lblMin = StoreLabel("")
        Me.lblSec = StoreLabel("")
        Me.lblPalette = StoreLabel("")
        Me.lblTrN = StoreLabel("0")
        Me.lblLST = StoreLabel("1")
        Me.lblRST = StoreLabel("0")
        Me.lblUn_dp = StoreLabel("0")
        Me.lblW_Spn = StoreLabel("0")
        Me.lblW_a = StoreLabel("0")
        Me.lblW_ch = StoreLabel("0")
        Me.lblAmWig = StoreLabel("0")
        Me.lblNgr = StoreLabel("0")
        Me.lblDoZoom = StoreLabel("0")
        Me.lblRV = StoreLabel("0")
        Me.lblStartTime = StoreLabel("0")
        Me.lblStart_samp = StoreLabel("0")
        Me.lblEnd_Samp = StoreLabel("0")
        Me.lblScan_Show = StoreLabel("0")
        Me.lblScanStart = StoreLabel("0")
        Me.lblDep = StoreLabel("0")
        Me.lblDepthCoff = StoreLabel("0")
        Me.lblDepZoom = StoreLabel("0")
        Me.lblAmSD = StoreLabel("0")
        Me.lblPFr = StoreLabel("0")
        Me.lblDrawGPS_Markers = StoreLabel("0")
        Me.SuspendLayout()
        '
        'SplitContainer1: Panel1 holds the profile from the form's client origin
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Size = New System.Drawing.Size(800, 560)
        Me.SplitContainer1.Panel1.Controls.Add(Me.G_Ruler)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Ruler_Left)
        Me.SplitContainer1.Panel1.Controls.Add(Me.picWattefall)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Ruler_Right)
        Me.SplitContainer1.Panel1.Controls.Add(Me.HS)
        Me.SplitContainer1.Panel1.Controls.Add(Me.HS_Wigg)
        Me.SplitContainer1.Panel1.Controls.Add(Me.prFFT)
        Me.SplitContainer1.Panel1.Controls.Add(Me.picPal2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Pal_Ruller)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblRRuler)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblDRF)
        '
        'G_Ruler
        '
        Me.G_Ruler.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.G_Ruler.Location = New System.Drawing.Point(65, 25)
        Me.G_Ruler.Name = "G_Ruler"
        Me.G_Ruler.Size = New System.Drawing.Size(670, 25)
        '
        'Ruler_Left
        '
        Me.Ruler_Left.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.Ruler_Left.Location = New System.Drawing.Point(20, 50)
        Me.Ruler_Left.Name = "Ruler_Left"
        Me.Ruler_Left.Size = New System.Drawing.Size(45, 415)
        '
        'picWattefall
        '
        Me.picWattefall.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.picWattefall.Location = New System.Drawing.Point(65, 50)
        Me.picWattefall.Name = "picWattefall"
        Me.picWattefall.Size = New System.Drawing.Size(670, 415)
        Me.picWattefall.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Ruler_Right
        '
        Me.Ruler_Right.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Ruler_Right.Location = New System.Drawing.Point(735, 50)
        Me.Ruler_Right.Name = "Ruler_Right"
        Me.Ruler_Right.Size = New System.Drawing.Size(45, 415)
        '
        'HS, HS_Wigg and prFFT: placed under the picture by picWattefall_Resize
        '
        Me.HS.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom, System.Windows.Forms.AnchorStyles)
        Me.HS.LargeChange = 1
        Me.HS.Location = New System.Drawing.Point(65, 467)
        Me.HS.Maximum = 0
        Me.HS.Name = "HS"
        Me.HS.Size = New System.Drawing.Size(670, 15)
        Me.HS_Wigg.Anchor = Me.HS.Anchor
        Me.HS_Wigg.Location = New System.Drawing.Point(65, 470)
        Me.HS_Wigg.Name = "HS_Wigg"
        Me.HS_Wigg.Size = New System.Drawing.Size(670, 15)
        Me.HS_Wigg.Visible = False
        Me.prFFT.Name = "prFFT"
        Me.prFFT.Visible = False
        '
        'picPal2: the colour bar, placed by MainForm_Resize; Pal_Ruller: its amplitude scale
        '
        Me.picPal2.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom, System.Windows.Forms.AnchorStyles)
        Me.picPal2.Location = New System.Drawing.Point(272, 487)
        Me.picPal2.Name = "picPal2"
        Me.picPal2.Size = New System.Drawing.Size(256, 50)
        Me.picPal2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pal_Ruller.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Pal_Ruller.Location = New System.Drawing.Point(0, 538)
        Me.Pal_Ruller.Name = "Pal_Ruller"
        Me.Pal_Ruller.Size = New System.Drawing.Size(800, 20)
        '
        'lblRRuler and lblDRF measure the captions; lstGain and txtText keep the gain points and header text
        '
        Me.lblRRuler.AutoSize = True
        Me.lblRRuler.Visible = False
        Me.lblDRF.AutoSize = True
        Me.lblDRF.Visible = False
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 560)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "MainForm"
        Me.Text = "MainForm"
        Me.ResumeLayout(False)

    End Sub

    Private Function StoreLabel(ByVal text As String) As System.Windows.Forms.Label
        StoreLabel = New System.Windows.Forms.Label()
        StoreLabel.Text = text
        StoreLabel.Visible = False
    End Function
End Class
