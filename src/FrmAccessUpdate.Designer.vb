<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FrmAccessUpdate

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
	Public WithEvents CmdClose As System.Windows.Forms.Button
	Public WithEvents CmdLocationDB As System.Windows.Forms.Button
	Public WithEvents TxtDatabase As System.Windows.Forms.TextBox
	Public WithEvents ImageList1 As System.Windows.Forms.ImageList
	Private WithEvents _Picture1_9 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_8 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_7 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_6 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_5 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_4 As System.Windows.Forms.PictureBox
	Public WithEvents CmdUpdate As System.Windows.Forms.Button
	Private WithEvents _Picture1_0 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_1 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_2 As System.Windows.Forms.PictureBox
	Private WithEvents _Picture1_3 As System.Windows.Forms.PictureBox
	Private WithEvents _sbStatusBar_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents SbStatusBar As System.Windows.Forms.StatusStrip
	Public WithEvents Label1 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_9 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_8 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_7 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_6 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_5 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_4 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_0 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_1 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_2 As System.Windows.Forms.Label
	Private WithEvents _lblProgress_3 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAccessUpdate))
        Me.CmdClose = New System.Windows.Forms.Button
        Me.CmdLocationDB = New System.Windows.Forms.Button
        Me.TxtDatabase = New System.Windows.Forms.TextBox
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me._Picture1_9 = New System.Windows.Forms.PictureBox
        Me._Picture1_8 = New System.Windows.Forms.PictureBox
        Me._Picture1_7 = New System.Windows.Forms.PictureBox
        Me._Picture1_6 = New System.Windows.Forms.PictureBox
        Me._Picture1_5 = New System.Windows.Forms.PictureBox
        Me._Picture1_4 = New System.Windows.Forms.PictureBox
        Me.CmdUpdate = New System.Windows.Forms.Button
        Me._Picture1_0 = New System.Windows.Forms.PictureBox
        Me._Picture1_1 = New System.Windows.Forms.PictureBox
        Me._Picture1_2 = New System.Windows.Forms.PictureBox
        Me._Picture1_3 = New System.Windows.Forms.PictureBox
        Me.SbStatusBar = New System.Windows.Forms.StatusStrip
        Me._sbStatusBar_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me._lblProgress_9 = New System.Windows.Forms.Label
        Me._lblProgress_8 = New System.Windows.Forms.Label
        Me._lblProgress_7 = New System.Windows.Forms.Label
        Me._lblProgress_6 = New System.Windows.Forms.Label
        Me._lblProgress_5 = New System.Windows.Forms.Label
        Me._lblProgress_4 = New System.Windows.Forms.Label
        Me._lblProgress_0 = New System.Windows.Forms.Label
        Me._lblProgress_1 = New System.Windows.Forms.Label
        Me._lblProgress_2 = New System.Windows.Forms.Label
        Me._lblProgress_3 = New System.Windows.Forms.Label
        CType(Me._Picture1_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SbStatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdClose
        '
        Me.CmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Location = New System.Drawing.Point(199, 332)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(96, 26)
        Me.CmdClose.TabIndex = 25
        Me.CmdClose.Text = "Close"
        '
        'CmdLocationDB
        '
        Me.CmdLocationDB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdLocationDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdLocationDB.Location = New System.Drawing.Point(372, 303)
        Me.CmdLocationDB.Name = "CmdLocationDB"
        Me.CmdLocationDB.Size = New System.Drawing.Size(27, 21)
        Me.CmdLocationDB.TabIndex = 23
        Me.CmdLocationDB.Text = "..."
        '
        'TxtDatabase
        '
        Me.TxtDatabase.AcceptsReturn = True
        Me.TxtDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtDatabase.Location = New System.Drawing.Point(4, 303)
        Me.TxtDatabase.MaxLength = 0
        Me.TxtDatabase.Name = "TxtDatabase"
        Me.TxtDatabase.Size = New System.Drawing.Size(362, 20)
        Me.TxtDatabase.TabIndex = 22
        Me.TxtDatabase.Text = "C:\Program Files\Database\RedSky.mdb"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImageList1.Images.SetKeyName(0, "TICK")
        Me.ImageList1.Images.SetKeyName(1, "REDONGREEN")
        Me.ImageList1.Images.SetKeyName(2, "RED")
        '
        '_Picture1_9
        '
        Me._Picture1_9.Image = CType(resources.GetObject("_Picture1_9.Image"), System.Drawing.Image)
        Me._Picture1_9.Location = New System.Drawing.Point(15, 245)
        Me._Picture1_9.Name = "_Picture1_9"
        Me._Picture1_9.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_9.TabIndex = 20
        Me._Picture1_9.TabStop = False
        '
        '_Picture1_8
        '
        Me._Picture1_8.Image = CType(resources.GetObject("_Picture1_8.Image"), System.Drawing.Image)
        Me._Picture1_8.Location = New System.Drawing.Point(15, 220)
        Me._Picture1_8.Name = "_Picture1_8"
        Me._Picture1_8.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_8.TabIndex = 18
        Me._Picture1_8.TabStop = False
        '
        '_Picture1_7
        '
        Me._Picture1_7.Image = CType(resources.GetObject("_Picture1_7.Image"), System.Drawing.Image)
        Me._Picture1_7.Location = New System.Drawing.Point(15, 195)
        Me._Picture1_7.Name = "_Picture1_7"
        Me._Picture1_7.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_7.TabIndex = 16
        Me._Picture1_7.TabStop = False
        '
        '_Picture1_6
        '
        Me._Picture1_6.Image = CType(resources.GetObject("_Picture1_6.Image"), System.Drawing.Image)
        Me._Picture1_6.Location = New System.Drawing.Point(15, 170)
        Me._Picture1_6.Name = "_Picture1_6"
        Me._Picture1_6.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_6.TabIndex = 14
        Me._Picture1_6.TabStop = False
        '
        '_Picture1_5
        '
        Me._Picture1_5.Image = CType(resources.GetObject("_Picture1_5.Image"), System.Drawing.Image)
        Me._Picture1_5.Location = New System.Drawing.Point(15, 145)
        Me._Picture1_5.Name = "_Picture1_5"
        Me._Picture1_5.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_5.TabIndex = 12
        Me._Picture1_5.TabStop = False
        '
        '_Picture1_4
        '
        Me._Picture1_4.Image = CType(resources.GetObject("_Picture1_4.Image"), System.Drawing.Image)
        Me._Picture1_4.Location = New System.Drawing.Point(15, 120)
        Me._Picture1_4.Name = "_Picture1_4"
        Me._Picture1_4.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_4.TabIndex = 10
        Me._Picture1_4.TabStop = False
        '
        'CmdUpdate
        '
        Me.CmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdUpdate.Location = New System.Drawing.Point(303, 332)
        Me.CmdUpdate.Name = "CmdUpdate"
        Me.CmdUpdate.Size = New System.Drawing.Size(96, 26)
        Me.CmdUpdate.TabIndex = 5
        Me.CmdUpdate.Text = "Update!.."
        '
        '_Picture1_0
        '
        Me._Picture1_0.Image = CType(resources.GetObject("_Picture1_0.Image"), System.Drawing.Image)
        Me._Picture1_0.Location = New System.Drawing.Point(15, 22)
        Me._Picture1_0.Name = "_Picture1_0"
        Me._Picture1_0.Size = New System.Drawing.Size(22, 23)
        Me._Picture1_0.TabIndex = 4
        Me._Picture1_0.TabStop = False
        '
        '_Picture1_1
        '
        Me._Picture1_1.Image = CType(resources.GetObject("_Picture1_1.Image"), System.Drawing.Image)
        Me._Picture1_1.Location = New System.Drawing.Point(15, 50)
        Me._Picture1_1.Name = "_Picture1_1"
        Me._Picture1_1.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_1.TabIndex = 3
        Me._Picture1_1.TabStop = False
        '
        '_Picture1_2
        '
        Me._Picture1_2.Image = CType(resources.GetObject("_Picture1_2.Image"), System.Drawing.Image)
        Me._Picture1_2.Location = New System.Drawing.Point(15, 73)
        Me._Picture1_2.Name = "_Picture1_2"
        Me._Picture1_2.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_2.TabIndex = 2
        Me._Picture1_2.TabStop = False
        '
        '_Picture1_3
        '
        Me._Picture1_3.Image = CType(resources.GetObject("_Picture1_3.Image"), System.Drawing.Image)
        Me._Picture1_3.Location = New System.Drawing.Point(15, 95)
        Me._Picture1_3.Name = "_Picture1_3"
        Me._Picture1_3.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_3.TabIndex = 1
        Me._Picture1_3.TabStop = False
        '
        'SbStatusBar
        '
        Me.SbStatusBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SbStatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sbStatusBar_Panel1})
        Me.SbStatusBar.Location = New System.Drawing.Point(0, 368)
        Me.SbStatusBar.Name = "SbStatusBar"
        Me.SbStatusBar.Size = New System.Drawing.Size(411, 22)
        Me.SbStatusBar.TabIndex = 0
        Me.SbStatusBar.Text = "Connecting"
        '
        '_sbStatusBar_Panel1
        '
        Me._sbStatusBar_Panel1.AutoSize = False
        Me._sbStatusBar_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._sbStatusBar_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sbStatusBar_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._sbStatusBar_Panel1.Name = "_sbStatusBar_Panel1"
        Me._sbStatusBar_Panel1.Size = New System.Drawing.Size(96, 22)
        Me._sbStatusBar_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 279)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 21)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Database = "
        '
        '_lblProgress_9
        '
        Me._lblProgress_9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_9.Location = New System.Drawing.Point(40, 247)
        Me._lblProgress_9.Name = "_lblProgress_9"
        Me._lblProgress_9.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_9.TabIndex = 21
        '
        '_lblProgress_8
        '
        Me._lblProgress_8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_8.Location = New System.Drawing.Point(40, 222)
        Me._lblProgress_8.Name = "_lblProgress_8"
        Me._lblProgress_8.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_8.TabIndex = 19
        '
        '_lblProgress_7
        '
        Me._lblProgress_7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_7.Location = New System.Drawing.Point(40, 197)
        Me._lblProgress_7.Name = "_lblProgress_7"
        Me._lblProgress_7.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_7.TabIndex = 17
        '
        '_lblProgress_6
        '
        Me._lblProgress_6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_6.Location = New System.Drawing.Point(40, 172)
        Me._lblProgress_6.Name = "_lblProgress_6"
        Me._lblProgress_6.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_6.TabIndex = 15
        '
        '_lblProgress_5
        '
        Me._lblProgress_5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_5.Location = New System.Drawing.Point(40, 147)
        Me._lblProgress_5.Name = "_lblProgress_5"
        Me._lblProgress_5.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_5.TabIndex = 13
        '
        '_lblProgress_4
        '
        Me._lblProgress_4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_4.Location = New System.Drawing.Point(40, 122)
        Me._lblProgress_4.Name = "_lblProgress_4"
        Me._lblProgress_4.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_4.TabIndex = 11
        '
        '_lblProgress_0
        '
        Me._lblProgress_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_0.Location = New System.Drawing.Point(40, 22)
        Me._lblProgress_0.Name = "_lblProgress_0"
        Me._lblProgress_0.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_0.TabIndex = 9
        '
        '_lblProgress_1
        '
        Me._lblProgress_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_1.Location = New System.Drawing.Point(40, 50)
        Me._lblProgress_1.Name = "_lblProgress_1"
        Me._lblProgress_1.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_1.TabIndex = 8
        '
        '_lblProgress_2
        '
        Me._lblProgress_2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_2.Location = New System.Drawing.Point(40, 73)
        Me._lblProgress_2.Name = "_lblProgress_2"
        Me._lblProgress_2.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_2.TabIndex = 7
        '
        '_lblProgress_3
        '
        Me._lblProgress_3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_3.Location = New System.Drawing.Point(40, 97)
        Me._lblProgress_3.Name = "_lblProgress_3"
        Me._lblProgress_3.Size = New System.Drawing.Size(334, 20)
        Me._lblProgress_3.TabIndex = 6
        '
        'FrmAccessUpdate
        '
        Me.AcceptButton = Me.CmdUpdate
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(411, 390)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.CmdLocationDB)
        Me.Controls.Add(Me.TxtDatabase)
        Me.Controls.Add(Me._Picture1_9)
        Me.Controls.Add(Me._Picture1_8)
        Me.Controls.Add(Me._Picture1_7)
        Me.Controls.Add(Me._Picture1_6)
        Me.Controls.Add(Me._Picture1_5)
        Me.Controls.Add(Me._Picture1_4)
        Me.Controls.Add(Me.CmdUpdate)
        Me.Controls.Add(Me._Picture1_0)
        Me.Controls.Add(Me._Picture1_1)
        Me.Controls.Add(Me._Picture1_2)
        Me.Controls.Add(Me._Picture1_3)
        Me.Controls.Add(Me.SbStatusBar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._lblProgress_9)
        Me.Controls.Add(Me._lblProgress_8)
        Me.Controls.Add(Me._lblProgress_7)
        Me.Controls.Add(Me._lblProgress_6)
        Me.Controls.Add(Me._lblProgress_5)
        Me.Controls.Add(Me._lblProgress_4)
        Me.Controls.Add(Me._lblProgress_0)
        Me.Controls.Add(Me._lblProgress_1)
        Me.Controls.Add(Me._lblProgress_2)
        Me.Controls.Add(Me._lblProgress_3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MinimumSize = New System.Drawing.Size(419, 424)
        Me.Name = "FrmAccessUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Red Sky Database Upgrade"
        CType(Me._Picture1_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SbStatusBar.ResumeLayout(False)
        Me.SbStatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
