<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPalette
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgPalette))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.OpenPal = New System.Windows.Forms.OpenFileDialog()
        Me.SS = New System.Windows.Forms.StatusStrip()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pal8P = New System.Windows.Forms.PictureBox()
        Me.pal7P = New System.Windows.Forms.PictureBox()
        Me.pal6P = New System.Windows.Forms.PictureBox()
        Me.pal5P = New System.Windows.Forms.PictureBox()
        Me.pal4P = New System.Windows.Forms.PictureBox()
        Me.pal3P = New System.Windows.Forms.PictureBox()
        Me.pal2P = New System.Windows.Forms.PictureBox()
        Me.pal1P = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.pal8P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal7P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal6P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal5P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal4P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal3P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal2P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pal1P, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.pal8P)
        Me.GroupBox1.Controls.Add(Me.pal7P)
        Me.GroupBox1.Controls.Add(Me.pal6P)
        Me.GroupBox1.Controls.Add(Me.pal5P)
        Me.GroupBox1.Controls.Add(Me.pal4P)
        Me.GroupBox1.Controls.Add(Me.pal3P)
        Me.GroupBox1.Controls.Add(Me.pal2P)
        Me.GroupBox1.Controls.Add(Me.pal1P)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(182, 239)
        Me.GroupBox1.TabIndex = 31
        Me.GroupBox1.TabStop = False
        '
        'OpenPal
        '
        Me.OpenPal.FileName = "OpenFileDialog1"
        '
        'SS
        '
        Me.SS.Location = New System.Drawing.Point(0, 325)
        Me.SS.Name = "SS"
        Me.SS.Size = New System.Drawing.Size(220, 22)
        Me.SS.TabIndex = 20
        Me.SS.Text = "StatusStrip1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 434)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Label1"
        Me.Label1.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 421)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Label2"
        Me.Label2.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 19)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Size = New System.Drawing.Size(291, 256)
        Me.SplitContainer1.SplitterDistance = 238
        Me.SplitContainer1.TabIndex = 19
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 408)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Label4"
        '
        'pal8P
        '
        Me.pal8P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal8P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal8P.Location = New System.Drawing.Point(19, 202)
        Me.pal8P.Name = "pal8P"
        Me.pal8P.Size = New System.Drawing.Size(142, 19)
        Me.pal8P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal8P.TabIndex = 26
        Me.pal8P.TabStop = False
        '
        'pal7P
        '
        Me.pal7P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal7P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal7P.Location = New System.Drawing.Point(19, 176)
        Me.pal7P.Name = "pal7P"
        Me.pal7P.Size = New System.Drawing.Size(142, 20)
        Me.pal7P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal7P.TabIndex = 25
        Me.pal7P.TabStop = False
        '
        'pal6P
        '
        Me.pal6P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal6P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal6P.Location = New System.Drawing.Point(18, 150)
        Me.pal6P.Name = "pal6P"
        Me.pal6P.Size = New System.Drawing.Size(142, 20)
        Me.pal6P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal6P.TabIndex = 24
        Me.pal6P.TabStop = False
        '
        'pal5P
        '
        Me.pal5P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal5P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal5P.Location = New System.Drawing.Point(19, 124)
        Me.pal5P.Name = "pal5P"
        Me.pal5P.Size = New System.Drawing.Size(142, 20)
        Me.pal5P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal5P.TabIndex = 23
        Me.pal5P.TabStop = False
        '
        'pal4P
        '
        Me.pal4P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal4P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal4P.Location = New System.Drawing.Point(19, 98)
        Me.pal4P.Name = "pal4P"
        Me.pal4P.Size = New System.Drawing.Size(142, 20)
        Me.pal4P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal4P.TabIndex = 16
        Me.pal4P.TabStop = False
        '
        'pal3P
        '
        Me.pal3P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal3P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal3P.Location = New System.Drawing.Point(19, 72)
        Me.pal3P.Name = "pal3P"
        Me.pal3P.Size = New System.Drawing.Size(142, 20)
        Me.pal3P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal3P.TabIndex = 15
        Me.pal3P.TabStop = False
        '
        'pal2P
        '
        Me.pal2P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal2P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal2P.Location = New System.Drawing.Point(19, 46)
        Me.pal2P.Name = "pal2P"
        Me.pal2P.Size = New System.Drawing.Size(142, 20)
        Me.pal2P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal2P.TabIndex = 14
        Me.pal2P.TabStop = False
        '
        'pal1P
        '
        Me.pal1P.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pal1P.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal1P.Location = New System.Drawing.Point(19, 22)
        Me.pal1P.Name = "pal1P"
        Me.pal1P.Size = New System.Drawing.Size(142, 20)
        Me.pal1P.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pal1P.TabIndex = 13
        Me.pal1P.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Red
        Me.PictureBox1.Location = New System.Drawing.Point(13, 199)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(152, 27)
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(58, 288)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(111, 27)
        Me.Button1.TabIndex = 24
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'dlgPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(220, 347)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SS)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgPalette"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Palette"
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.pal8P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal7P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal6P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal5P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal4P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal3P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal2P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pal1P, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pal4P As System.Windows.Forms.PictureBox
    Friend WithEvents pal3P As System.Windows.Forms.PictureBox
    Friend WithEvents pal2P As System.Windows.Forms.PictureBox
    Friend WithEvents pal1P As System.Windows.Forms.PictureBox
    Friend WithEvents OpenPal As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pal8P As System.Windows.Forms.PictureBox
    Friend WithEvents pal7P As System.Windows.Forms.PictureBox
    Friend WithEvents pal6P As System.Windows.Forms.PictureBox
    Friend WithEvents pal5P As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SS As System.Windows.Forms.StatusStrip
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
