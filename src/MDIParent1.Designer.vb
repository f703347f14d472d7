<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIParent1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Windows Form Designer generated code 

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDIParent1))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RG = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WwwvelrorencomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.FileInfo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPalette = New System.Windows.Forms.ToolStripButton()
        Me.btMscan = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SB = New System.Windows.Forms.StatusStrip()
        Me.FileNa = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SpAm = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MaAm = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tstTraceNr = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PrBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.pbSave = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblPS = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnLastG = New System.Windows.Forms.ToolStripButton()
        Me.btnFastEndG = New System.Windows.Forms.ToolStripButton()
        Me.tbFramG = New System.Windows.Forms.ToolStripButton()
        Me.tbStopG = New System.Windows.Forms.ToolStripButton()
        Me.tbBackG = New System.Windows.Forms.ToolStripButton()
        Me.btnFastBackG = New System.Windows.Forms.ToolStripButton()
        Me.btnFirstG = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbStop = New System.Windows.Forms.ToolStripButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.OP = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lstb_hep = New System.Windows.Forms.ListBox()
        Me.lsta_hep = New System.Windows.Forms.ListBox()
        Me.lsthepval_B = New System.Windows.Forms.ListBox()
        Me.lsthepval_A = New System.Windows.Forms.ListBox()
        Me.lstHypTrace = New System.Windows.Forms.ListBox()
        Me.ColorSelector = New System.Windows.Forms.ColorDialog()
        Me.lstSpeed = New System.Windows.Forms.ListBox()
        Me.lstDC = New System.Windows.Forms.ListBox()
        Me.lstP_y = New System.Windows.Forms.ListBox()
        Me.lstt0 = New System.Windows.Forms.ListBox()
        Me.MenuStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SB.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.WindowsMenu, Me.HelpMenu, Me.DefToolStripMenuItem, Me.WwwvelrorencomToolStripMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.MdiWindowListItem = Me.WindowsMenu
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(1107, 24)
        Me.MenuStrip.TabIndex = 5
        Me.MenuStrip.Text = "MenuStrip"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.ToolStripSeparator3, Me.ToolStripSeparator4, Me.PrintToolStripMenuItem, Me.ToolStripSeparator5, Me.ExitToolStripMenuItem})
        Me.FileMenu.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(35, 20)
        Me.FileMenu.Text = "&File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(148, 6)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(148, 6)
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = Global.PelmeLin.My.Resources.Resources.Printer
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(148, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'WindowsMenu
        '
        Me.WindowsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.TileHorizontalToolStripMenuItem})
        Me.WindowsMenu.Name = "WindowsMenu"
        Me.WindowsMenu.Size = New System.Drawing.Size(62, 20)
        Me.WindowsMenu.Text = "&Windows"
        '
        'CascadeToolStripMenuItem
        '
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CascadeToolStripMenuItem.Text = "&Cascade"
        '
        'TileVerticalToolStripMenuItem
        '
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TileVerticalToolStripMenuItem.Text = "Tile &Vertical"
        '
        'TileHorizontalToolStripMenuItem
        '
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TileHorizontalToolStripMenuItem.Text = "Tile &Horizontal"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator8, Me.AboutToolStripMenuItem, Me.HelpToolStripMenuItem, Me.RG})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Size = New System.Drawing.Size(40, 20)
        Me.HelpMenu.Text = "&Help"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(190, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.AboutToolStripMenuItem.Text = "&About ..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'RG
        '
        Me.RG.Name = "RG"
        Me.RG.Size = New System.Drawing.Size(193, 22)
        Me.RG.Text = "Enter Registration Key"
        '
        'DefToolStripMenuItem
        '
        Me.DefToolStripMenuItem.Name = "DefToolStripMenuItem"
        Me.DefToolStripMenuItem.Size = New System.Drawing.Size(36, 20)
        Me.DefToolStripMenuItem.Text = "Def"
        Me.DefToolStripMenuItem.Visible = False
        '
        'WwwvelrorencomToolStripMenuItem
        '
        Me.WwwvelrorencomToolStripMenuItem.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WwwvelrorencomToolStripMenuItem.ForeColor = System.Drawing.Color.Blue
        Me.WwwvelrorencomToolStripMenuItem.Name = "WwwvelrorencomToolStripMenuItem"
        Me.WwwvelrorencomToolStripMenuItem.Size = New System.Drawing.Size(148, 20)
        Me.WwwvelrorencomToolStripMenuItem.Text = "www.velroren.com"
        '
        'ToolStrip
        '
        Me.ToolStrip.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.ToolStripButton1, Me.FileInfo, Me.ToolStripSeparator7, Me.btnPalette, Me.btMscan, Me.ToolStripSeparator1, Me.HelpToolStripButton})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1107, 31)
        Me.ToolStrip.TabIndex = 6
        Me.ToolStrip.Text = "ToolStrip"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = Global.PelmeLin.My.Resources.Resources.Open
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.OpenToolStripButton.Text = "Open"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = Global.PelmeLin.My.Resources.Resources.Printer
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButton1.Text = "Print"
        '
        'FileInfo
        '
        Me.FileInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FileInfo.Image = Global.PelmeLin.My.Resources.Resources.Header
        Me.FileInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FileInfo.Name = "FileInfo"
        Me.FileInfo.Size = New System.Drawing.Size(28, 28)
        Me.FileInfo.Text = "File Info"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 31)
        '
        'btnPalette
        '
        Me.btnPalette.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPalette.Image = Global.PelmeLin.My.Resources.Resources.Palette
        Me.btnPalette.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPalette.Name = "btnPalette"
        Me.btnPalette.Size = New System.Drawing.Size(28, 28)
        Me.btnPalette.Text = "Palette"
        '
        'btMscan
        '
        Me.btMscan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btMscan.Image = Global.PelmeLin.My.Resources.Resources.Meter_traces
        Me.btMscan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btMscan.Name = "btMscan"
        Me.btMscan.Size = New System.Drawing.Size(28, 28)
        Me.btMscan.Text = "Horizontal Scale"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = Global.PelmeLin.My.Resources.Resources.Help
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.HelpToolStripButton.Text = "Help"
        '
        'SB
        '
        Me.SB.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileNa, Me.SpAm, Me.MaAm, Me.tstTraceNr, Me.PrBar, Me.pbSave, Me.lblPS})
        Me.SB.Location = New System.Drawing.Point(0, 802)
        Me.SB.Name = "SB"
        Me.SB.Size = New System.Drawing.Size(1107, 22)
        Me.SB.TabIndex = 7
        Me.SB.Text = "StatusStrip"
        '
        'FileNa
        '
        Me.FileNa.Name = "FileNa"
        Me.FileNa.Size = New System.Drawing.Size(0, 17)
        '
        'SpAm
        '
        Me.SpAm.Name = "SpAm"
        Me.SpAm.Size = New System.Drawing.Size(0, 17)
        '
        'MaAm
        '
        Me.MaAm.Name = "MaAm"
        Me.MaAm.Size = New System.Drawing.Size(0, 17)
        '
        'tstTraceNr
        '
        Me.tstTraceNr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tstTraceNr.Name = "tstTraceNr"
        Me.tstTraceNr.Size = New System.Drawing.Size(38, 17)
        Me.tstTraceNr.Text = "Trace:"
        '
        'PrBar
        '
        Me.PrBar.Name = "PrBar"
        Me.PrBar.Size = New System.Drawing.Size(150, 16)
        Me.PrBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PrBar.Visible = False
        '
        'pbSave
        '
        Me.pbSave.Name = "pbSave"
        Me.pbSave.Size = New System.Drawing.Size(300, 16)
        Me.pbSave.Visible = False
        '
        'lblPS
        '
        Me.lblPS.Name = "lblPS"
        Me.lblPS.Size = New System.Drawing.Size(0, 17)
        Me.lblPS.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLastG, Me.btnFastEndG, Me.tbFramG, Me.tbStopG, Me.tbBackG, Me.btnFastBackG, Me.btnFirstG, Me.ToolStripSeparator10, Me.tbStop})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 771)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ToolStrip1.Size = New System.Drawing.Size(1107, 31)
        Me.ToolStrip1.TabIndex = 11
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnLastG
        '
        Me.btnLastG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLastG.Image = CType(resources.GetObject("btnLastG.Image"), System.Drawing.Image)
        Me.btnLastG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLastG.Name = "btnLastG"
        Me.btnLastG.Size = New System.Drawing.Size(28, 28)
        Me.btnLastG.Text = "End"
        '
        'btnFastEndG
        '
        Me.btnFastEndG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFastEndG.Image = CType(resources.GetObject("btnFastEndG.Image"), System.Drawing.Image)
        Me.btnFastEndG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFastEndG.Name = "btnFastEndG"
        Me.btnFastEndG.Size = New System.Drawing.Size(28, 28)
        Me.btnFastEndG.Text = "Fast forward"
        '
        'tbFramG
        '
        Me.tbFramG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbFramG.Image = CType(resources.GetObject("tbFramG.Image"), System.Drawing.Image)
        Me.tbFramG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFramG.Name = "tbFramG"
        Me.tbFramG.Size = New System.Drawing.Size(28, 28)
        Me.tbFramG.Text = "Forward"
        '
        'tbStopG
        '
        Me.tbStopG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbStopG.Image = CType(resources.GetObject("tbStopG.Image"), System.Drawing.Image)
        Me.tbStopG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbStopG.Name = "tbStopG"
        Me.tbStopG.Size = New System.Drawing.Size(28, 28)
        Me.tbStopG.Text = "Stop"
        '
        'tbBackG
        '
        Me.tbBackG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbBackG.Image = CType(resources.GetObject("tbBackG.Image"), System.Drawing.Image)
        Me.tbBackG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbBackG.Name = "tbBackG"
        Me.tbBackG.Size = New System.Drawing.Size(28, 28)
        Me.tbBackG.Text = "Rewind"
        '
        'btnFastBackG
        '
        Me.btnFastBackG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFastBackG.Image = CType(resources.GetObject("btnFastBackG.Image"), System.Drawing.Image)
        Me.btnFastBackG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFastBackG.Name = "btnFastBackG"
        Me.btnFastBackG.Size = New System.Drawing.Size(28, 28)
        Me.btnFastBackG.Text = "Fast rewind"
        '
        'btnFirstG
        '
        Me.btnFirstG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFirstG.Image = CType(resources.GetObject("btnFirstG.Image"), System.Drawing.Image)
        Me.btnFirstG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFirstG.Name = "btnFirstG"
        Me.btnFirstG.Size = New System.Drawing.Size(28, 28)
        Me.btnFirstG.Text = "Start"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 31)
        '
        'tbStop
        '
        Me.tbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbStop.Image = Global.PelmeLin.My.Resources.Resources._Stop
        Me.tbStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbStop.Name = "tbStop"
        Me.tbStop.Size = New System.Drawing.Size(28, 28)
        Me.tbStop.Text = "ToolStripButton1"
        Me.tbStop.ToolTipText = "Stop Loading file"
        Me.tbStop.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(-14, 345)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(17, 112)
        Me.TextBox1.TabIndex = 13
        Me.TextBox1.Visible = False
        '
        'OP
        '
        Me.OP.FileName = "OpenFileDialog1"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lstb_hep
        '
        Me.lstb_hep.FormattingEnabled = True
        Me.lstb_hep.Location = New System.Drawing.Point(-311, 241)
        Me.lstb_hep.Name = "lstb_hep"
        Me.lstb_hep.Size = New System.Drawing.Size(93, 121)
        Me.lstb_hep.TabIndex = 23
        Me.lstb_hep.Visible = False
        '
        'lsta_hep
        '
        Me.lsta_hep.FormattingEnabled = True
        Me.lsta_hep.Location = New System.Drawing.Point(-418, 241)
        Me.lsta_hep.Name = "lsta_hep"
        Me.lsta_hep.Size = New System.Drawing.Size(85, 121)
        Me.lsta_hep.TabIndex = 24
        Me.lsta_hep.Visible = False
        '
        'lsthepval_B
        '
        Me.lsthepval_B.FormattingEnabled = True
        Me.lsthepval_B.Location = New System.Drawing.Point(-311, 62)
        Me.lsthepval_B.Name = "lsthepval_B"
        Me.lsthepval_B.Size = New System.Drawing.Size(93, 173)
        Me.lsthepval_B.TabIndex = 25
        Me.lsthepval_B.Visible = False
        '
        'lsthepval_A
        '
        Me.lsthepval_A.FormattingEnabled = True
        Me.lsthepval_A.Location = New System.Drawing.Point(-410, 62)
        Me.lsthepval_A.Name = "lsthepval_A"
        Me.lsthepval_A.Size = New System.Drawing.Size(93, 173)
        Me.lsthepval_A.TabIndex = 26
        Me.lsthepval_A.Visible = False
        '
        'lstHypTrace
        '
        Me.lstHypTrace.FormattingEnabled = True
        Me.lstHypTrace.Location = New System.Drawing.Point(-298, 89)
        Me.lstHypTrace.Name = "lstHypTrace"
        Me.lstHypTrace.Size = New System.Drawing.Size(148, 108)
        Me.lstHypTrace.TabIndex = 27
        Me.lstHypTrace.Visible = False
        '
        'lstSpeed
        '
        Me.lstSpeed.FormattingEnabled = True
        Me.lstSpeed.Location = New System.Drawing.Point(-298, 61)
        Me.lstSpeed.Name = "lstSpeed"
        Me.lstSpeed.Size = New System.Drawing.Size(159, 56)
        Me.lstSpeed.TabIndex = 29
        Me.lstSpeed.Visible = False
        '
        'lstDC
        '
        Me.lstDC.FormattingEnabled = True
        Me.lstDC.Location = New System.Drawing.Point(-298, 123)
        Me.lstDC.Name = "lstDC"
        Me.lstDC.Size = New System.Drawing.Size(159, 43)
        Me.lstDC.TabIndex = 30
        Me.lstDC.Visible = False
        '
        'lstP_y
        '
        Me.lstP_y.FormattingEnabled = True
        Me.lstP_y.Location = New System.Drawing.Point(-298, 61)
        Me.lstP_y.Name = "lstP_y"
        Me.lstP_y.Size = New System.Drawing.Size(148, 134)
        Me.lstP_y.TabIndex = 31
        '
        'lstt0
        '
        Me.lstt0.FormattingEnabled = True
        Me.lstt0.Location = New System.Drawing.Point(-363, 501)
        Me.lstt0.Name = "lstt0"
        Me.lstt0.Size = New System.Drawing.Size(120, 95)
        Me.lstt0.TabIndex = 33
        '
        'MDIParent1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1107, 824)
        Me.Controls.Add(Me.lstt0)
        Me.Controls.Add(Me.lstP_y)
        Me.Controls.Add(Me.lstDC)
        Me.Controls.Add(Me.lstSpeed)
        Me.Controls.Add(Me.lstHypTrace)
        Me.Controls.Add(Me.lsthepval_A)
        Me.Controls.Add(Me.lsthepval_B)
        Me.Controls.Add(Me.lsta_hep)
        Me.Controls.Add(Me.lstb_hep)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.SB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "MDIParent1"
        Me.Text = "PelmeLin® Viewer "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.SB.ResumeLayout(False)
        Me.SB.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WwwvelrorencomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnPalette As System.Windows.Forms.ToolStripButton
    Friend WithEvents btMscan As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SB As System.Windows.Forms.StatusStrip
    Friend WithEvents FileNa As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SpAm As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MaAm As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tstTraceNr As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PrBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pbSave As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblPS As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnLastG As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFastEndG As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbFramG As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbStopG As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbBackG As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFastBackG As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFirstG As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents OP As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lstb_hep As System.Windows.Forms.ListBox
    Friend WithEvents lsta_hep As System.Windows.Forms.ListBox
    Friend WithEvents lsthepval_B As System.Windows.Forms.ListBox
    Friend WithEvents lsthepval_A As System.Windows.Forms.ListBox
    Friend WithEvents lstHypTrace As System.Windows.Forms.ListBox
    Friend WithEvents ColorSelector As System.Windows.Forms.ColorDialog
    Friend WithEvents lstSpeed As System.Windows.Forms.ListBox
    Friend WithEvents lstDC As System.Windows.Forms.ListBox
    Friend WithEvents lstP_y As System.Windows.Forms.ListBox
    Friend WithEvents lstt0 As System.Windows.Forms.ListBox
End Class
