<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintNu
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintNu))
        Me.txtTStart = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtTPage = New System.Windows.Forms.TextBox
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.picImage = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.picWigg = New System.Windows.Forms.PictureBox
        Me.lblMaxBy = New System.Windows.Forms.Label
        Me.lblSamp = New System.Windows.Forms.Label
        Me.lblW_a = New System.Windows.Forms.Label
        Me.lblW_Ch = New System.Windows.Forms.Label
        Me.lblW_Skp = New System.Windows.Forms.Label
        Me.lblW_Sck = New System.Windows.Forms.Label
        Me.lblW_Spn = New System.Windows.Forms.Label
        Me.lstMarkers = New System.Windows.Forms.ListBox
        Me.pb = New System.Windows.Forms.ProgressBar
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.rbP1 = New System.Windows.Forms.RadioButton
        Me.btnPrint = New System.Windows.Forms.Button
        Me.lblDrawGPS_Markers = New System.Windows.Forms.Label
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.rbPAll = New System.Windows.Forms.RadioButton
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblLabel = New System.Windows.Forms.Label
        Me.lblGRuller = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button1 = New System.Windows.Forms.Button
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWigg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTStart
        '
        Me.txtTStart.Location = New System.Drawing.Point(120, 52)
        Me.txtTStart.Name = "txtTStart"
        Me.txtTStart.Size = New System.Drawing.Size(78, 21)
        Me.txtTStart.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Start from trace:"
        '
        'txtTPage
        '
        Me.txtTPage.Location = New System.Drawing.Point(120, 22)
        Me.txtTPage.Name = "txtTPage"
        Me.txtTPage.Size = New System.Drawing.Size(77, 21)
        Me.txtTPage.TabIndex = 1
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Traces per page:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(19, 429)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(49, 16)
        Me.Label10.TabIndex = 71
        Me.Label10.Text = "Label6"
        '
        'picImage
        '
        Me.picImage.Location = New System.Drawing.Point(500, 190)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(8, 8)
        Me.picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picImage.TabIndex = 70
        Me.picImage.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(69, 308)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 69
        Me.Label5.Text = "Label5"
        Me.Label5.Visible = False
        '
        'picWigg
        '
        Me.picWigg.Location = New System.Drawing.Point(488, 28)
        Me.picWigg.Name = "picWigg"
        Me.picWigg.Size = New System.Drawing.Size(154, 116)
        Me.picWigg.TabIndex = 68
        Me.picWigg.TabStop = False
        '
        'lblMaxBy
        '
        Me.lblMaxBy.AutoSize = True
        Me.lblMaxBy.Location = New System.Drawing.Point(533, 465)
        Me.lblMaxBy.Name = "lblMaxBy"
        Me.lblMaxBy.Size = New System.Drawing.Size(39, 13)
        Me.lblMaxBy.TabIndex = 67
        Me.lblMaxBy.Text = "Label8"
        '
        'lblSamp
        '
        Me.lblSamp.AutoSize = True
        Me.lblSamp.Location = New System.Drawing.Point(477, 593)
        Me.lblSamp.Name = "lblSamp"
        Me.lblSamp.Size = New System.Drawing.Size(39, 13)
        Me.lblSamp.TabIndex = 66
        Me.lblSamp.Text = "Label8"
        '
        'lblW_a
        '
        Me.lblW_a.AutoSize = True
        Me.lblW_a.Location = New System.Drawing.Point(472, 571)
        Me.lblW_a.Name = "lblW_a"
        Me.lblW_a.Size = New System.Drawing.Size(39, 13)
        Me.lblW_a.TabIndex = 65
        Me.lblW_a.Text = "Label8"
        '
        'lblW_Ch
        '
        Me.lblW_Ch.AutoSize = True
        Me.lblW_Ch.Location = New System.Drawing.Point(472, 537)
        Me.lblW_Ch.Name = "lblW_Ch"
        Me.lblW_Ch.Size = New System.Drawing.Size(39, 13)
        Me.lblW_Ch.TabIndex = 64
        Me.lblW_Ch.Text = "Label8"
        '
        'lblW_Skp
        '
        Me.lblW_Skp.AutoSize = True
        Me.lblW_Skp.Location = New System.Drawing.Point(472, 516)
        Me.lblW_Skp.Name = "lblW_Skp"
        Me.lblW_Skp.Size = New System.Drawing.Size(39, 13)
        Me.lblW_Skp.TabIndex = 63
        Me.lblW_Skp.Text = "Label8"
        '
        'lblW_Sck
        '
        Me.lblW_Sck.AutoSize = True
        Me.lblW_Sck.Location = New System.Drawing.Point(472, 490)
        Me.lblW_Sck.Name = "lblW_Sck"
        Me.lblW_Sck.Size = New System.Drawing.Size(39, 13)
        Me.lblW_Sck.TabIndex = 62
        Me.lblW_Sck.Text = "Label8"
        '
        'lblW_Spn
        '
        Me.lblW_Spn.AutoSize = True
        Me.lblW_Spn.Location = New System.Drawing.Point(465, 464)
        Me.lblW_Spn.Name = "lblW_Spn"
        Me.lblW_Spn.Size = New System.Drawing.Size(39, 13)
        Me.lblW_Spn.TabIndex = 61
        Me.lblW_Spn.Text = "Label8"
        '
        'lstMarkers
        '
        Me.lstMarkers.FormattingEnabled = True
        Me.lstMarkers.Location = New System.Drawing.Point(533, 28)
        Me.lstMarkers.Name = "lstMarkers"
        Me.lstMarkers.Size = New System.Drawing.Size(128, 277)
        Me.lstMarkers.TabIndex = 60
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(14, 234)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(289, 12)
        Me.pb.TabIndex = 59
        Me.pb.Visible = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(236, 254)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 46
        Me.Cancel_Button.Text = "Cancel"
        '
        'rbP1
        '
        Me.rbP1.AutoSize = True
        Me.rbP1.Checked = True
        Me.rbP1.Location = New System.Drawing.Point(120, 79)
        Me.rbP1.Name = "rbP1"
        Me.rbP1.Size = New System.Drawing.Size(116, 19)
        Me.rbP1.TabIndex = 3
        Me.rbP1.TabStop = True
        Me.rbP1.Text = "Print only 1 page"
        Me.rbP1.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(163, 252)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(67, 23)
        Me.btnPrint.TabIndex = 58
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'lblDrawGPS_Markers
        '
        Me.lblDrawGPS_Markers.AutoSize = True
        Me.lblDrawGPS_Markers.Location = New System.Drawing.Point(27, 264)
        Me.lblDrawGPS_Markers.Name = "lblDrawGPS_Markers"
        Me.lblDrawGPS_Markers.Size = New System.Drawing.Size(39, 13)
        Me.lblDrawGPS_Markers.TabIndex = 72
        Me.lblDrawGPS_Markers.Text = "Label6"
        Me.lblDrawGPS_Markers.Visible = False
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'rbPAll
        '
        Me.rbPAll.AutoSize = True
        Me.rbPAll.Location = New System.Drawing.Point(120, 104)
        Me.rbPAll.Name = "rbPAll"
        Me.rbPAll.Size = New System.Drawing.Size(85, 19)
        Me.rbPAll.TabIndex = 3
        Me.rbPAll.TabStop = True
        Me.rbPAll.Text = "Print all file"
        Me.rbPAll.UseVisualStyleBackColor = True
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(49, 485)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(56, 18)
        Me.lblHeader.TabIndex = 57
        Me.lblHeader.Text = "Label5"
        Me.lblHeader.Visible = False
        '
        'lblLabel
        '
        Me.lblLabel.AutoSize = True
        Me.lblLabel.Location = New System.Drawing.Point(111, 485)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.Size = New System.Drawing.Size(39, 13)
        Me.lblLabel.TabIndex = 56
        Me.lblLabel.Text = "Label5"
        Me.lblLabel.Visible = False
        '
        'lblGRuller
        '
        Me.lblGRuller.AutoSize = True
        Me.lblGRuller.Location = New System.Drawing.Point(4, 485)
        Me.lblGRuller.Name = "lblGRuller"
        Me.lblGRuller.Size = New System.Drawing.Size(39, 13)
        Me.lblGRuller.TabIndex = 55
        Me.lblGRuller.Text = "Label5"
        Me.lblGRuller.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(200, 480)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(104, 20)
        Me.TextBox1.TabIndex = 54
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(32, 348)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(251, 173)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 53
        Me.PictureBox1.TabStop = False
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(14, 208)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(289, 20)
        Me.TextBox4.TabIndex = 52
        Me.TextBox4.Text = "Created by PelmeLin Viewer, www.vendor.example"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(11, 190)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 15)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "Footer:"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(14, 167)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(289, 20)
        Me.TextBox3.TabIndex = 50
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(11, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 15)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Header :"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbP1)
        Me.GroupBox1.Controls.Add(Me.rbPAll)
        Me.GroupBox1.Controls.Add(Me.txtTStart)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtTPage)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(14, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(289, 134)
        Me.GroupBox1.TabIndex = 48
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Print area"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(365, 476)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(101, 27)
        Me.Button1.TabIndex = 47
        Me.Button1.Text = "Print Preview"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PrintNu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(313, 322)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.picImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.picWigg)
        Me.Controls.Add(Me.lblMaxBy)
        Me.Controls.Add(Me.lblSamp)
        Me.Controls.Add(Me.lblW_a)
        Me.Controls.Add(Me.lblW_Ch)
        Me.Controls.Add(Me.lblW_Skp)
        Me.Controls.Add(Me.lblW_Sck)
        Me.Controls.Add(Me.lblW_Spn)
        Me.Controls.Add(Me.lstMarkers)
        Me.Controls.Add(Me.pb)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.lblDrawGPS_Markers)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblLabel)
        Me.Controls.Add(Me.lblGRuller)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintNu"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PrintNu"
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWigg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTStart As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTPage As System.Windows.Forms.TextBox
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents picWigg As System.Windows.Forms.PictureBox
    Friend WithEvents lblMaxBy As System.Windows.Forms.Label
    Friend WithEvents lblSamp As System.Windows.Forms.Label
    Friend WithEvents lblW_a As System.Windows.Forms.Label
    Friend WithEvents lblW_Ch As System.Windows.Forms.Label
    Friend WithEvents lblW_Skp As System.Windows.Forms.Label
    Friend WithEvents lblW_Sck As System.Windows.Forms.Label
    Friend WithEvents lblW_Spn As System.Windows.Forms.Label
    Friend WithEvents lstMarkers As System.Windows.Forms.ListBox
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents rbP1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents lblDrawGPS_Markers As System.Windows.Forms.Label
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents rbPAll As System.Windows.Forms.RadioButton
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblLabel As System.Windows.Forms.Label
    Friend WithEvents lblGRuller As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
