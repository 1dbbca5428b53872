Partial Class gp2x
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  'Required by the Windows Form Designer
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gp2x))
    Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
    Me.TextBox8 = New System.Windows.Forms.TextBox
    Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
    Me.nbimages = New System.Windows.Forms.TextBox
    Me.TextBox4 = New System.Windows.Forms.TextBox
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.bpause = New System.Windows.Forms.Button
    Me.bstop = New System.Windows.Forms.Button
    Me.bplay = New System.Windows.Forms.Button
    Me.TextBox1 = New System.Windows.Forms.TextBox
    Me.Label1 = New System.Windows.Forms.Label
    Me.txtnbtiles = New System.Windows.Forms.TextBox
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.Label2 = New System.Windows.Forms.Label
    Me.TextBoxFrameRate = New System.Windows.Forms.TextBox
    Me.Radio320 = New System.Windows.Forms.RadioButton
    Me.Radio640 = New System.Windows.Forms.RadioButton
    Me.TextBox2 = New System.Windows.Forms.TextBox
    Me.CheckBox1 = New System.Windows.Forms.CheckBox
    Me.Label6 = New System.Windows.Forms.Label
    Me.abort = New System.Windows.Forms.Button
    Me.LabelExtra = New System.Windows.Forms.Label
    Me.tmpp = New System.Windows.Forms.Label
    Me.Reset = New System.Windows.Forms.Button
    Me.Label5 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.loadQTMovie = New System.Windows.Forms.Button
    Me.adressevideo = New System.Windows.Forms.TextBox
    Me.operation = New System.Windows.Forms.TextBox
    Me.barretotal = New System.Windows.Forms.ProgressBar
    Me.tol = New System.Windows.Forms.TrackBar
    Me.Label4 = New System.Windows.Forms.Label
    Me.charger = New System.Windows.Forms.Button
    Me.toll = New System.Windows.Forms.Label
    Me.compression = New System.Windows.Forms.Button
    Me.imag = New System.Windows.Forms.PictureBox
    Me.nomimage = New System.Windows.Forms.Label
    Me.QTMovie = New AxQTOControlLib.AxQTControl
    Me.Panel1.SuspendLayout()
    CType(Me.tol, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.imag, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.QTMovie, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'OpenFileDialog1
    '
    Me.OpenFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    '
    'TextBox8
    '
    Me.TextBox8.BackColor = System.Drawing.Color.White
    Me.TextBox8.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox8.Enabled = False
    Me.TextBox8.ForeColor = System.Drawing.Color.Black
    Me.TextBox8.Location = New System.Drawing.Point(133, 309)
    Me.TextBox8.Name = "TextBox8"
    Me.TextBox8.Size = New System.Drawing.Size(56, 13)
    Me.TextBox8.TabIndex = 139
    Me.TextBox8.Text = "frames"
    '
    'nbimages
    '
    Me.nbimages.BackColor = System.Drawing.Color.White
    Me.nbimages.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.nbimages.Enabled = False
    Me.nbimages.ForeColor = System.Drawing.Color.Black
    Me.nbimages.Location = New System.Drawing.Point(189, 309)
    Me.nbimages.Name = "nbimages"
    Me.nbimages.Size = New System.Drawing.Size(56, 13)
    Me.nbimages.TabIndex = 137
    '
    'TextBox4
    '
    Me.TextBox4.BackColor = System.Drawing.Color.White
    Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox4.Enabled = False
    Me.TextBox4.ForeColor = System.Drawing.Color.Black
    Me.TextBox4.Location = New System.Drawing.Point(9, 309)
    Me.TextBox4.Name = "TextBox4"
    Me.TextBox4.Size = New System.Drawing.Size(56, 13)
    Me.TextBox4.TabIndex = 130
    Me.TextBox4.Text = "tiles"
    '
    'Timer1
    '
    Me.Timer1.Interval = 50
    '
    'bpause
    '
    Me.bpause.BackColor = System.Drawing.Color.DarkRed
    Me.bpause.Location = New System.Drawing.Point(202, 354)
    Me.bpause.Name = "bpause"
    Me.bpause.Size = New System.Drawing.Size(56, 25)
    Me.bpause.TabIndex = 117
    Me.bpause.Text = "pause"
    Me.bpause.UseVisualStyleBackColor = False
    Me.bpause.Visible = False
    '
    'bstop
    '
    Me.bstop.BackColor = System.Drawing.Color.DarkRed
    Me.bstop.Location = New System.Drawing.Point(258, 354)
    Me.bstop.Name = "bstop"
    Me.bstop.Size = New System.Drawing.Size(56, 25)
    Me.bstop.TabIndex = 116
    Me.bstop.Text = "stop"
    Me.bstop.UseVisualStyleBackColor = False
    Me.bstop.Visible = False
    '
    'bplay
    '
    Me.bplay.BackColor = System.Drawing.Color.DarkRed
    Me.bplay.Location = New System.Drawing.Point(147, 354)
    Me.bplay.Name = "bplay"
    Me.bplay.Size = New System.Drawing.Size(56, 25)
    Me.bplay.TabIndex = 115
    Me.bplay.Text = "play"
    Me.bplay.UseVisualStyleBackColor = False
    Me.bplay.Visible = False
    '
    'TextBox1
    '
    Me.TextBox1.BackColor = System.Drawing.Color.Black
    Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox1.ForeColor = System.Drawing.Color.White
    Me.TextBox1.Location = New System.Drawing.Point(9, 490)
    Me.TextBox1.Multiline = True
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.ReadOnly = True
    Me.TextBox1.Size = New System.Drawing.Size(300, 25)
    Me.TextBox1.TabIndex = 113
    Me.TextBox1.Text = "contact : info@videotiles.example | www.videotiles.example"
    '
    'Label1
    '
    Me.Label1.BackColor = System.Drawing.Color.Black
    Me.Label1.ForeColor = System.Drawing.Color.Orchid
    Me.Label1.Location = New System.Drawing.Point(8, 354)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(112, 20)
    Me.Label1.TabIndex = 111
    '
    'txtnbtiles
    '
    Me.txtnbtiles.BackColor = System.Drawing.Color.White
    Me.txtnbtiles.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.txtnbtiles.Enabled = False
    Me.txtnbtiles.ForeColor = System.Drawing.Color.Black
    Me.txtnbtiles.Location = New System.Drawing.Point(65, 309)
    Me.txtnbtiles.Name = "txtnbtiles"
    Me.txtnbtiles.Size = New System.Drawing.Size(56, 13)
    Me.txtnbtiles.TabIndex = 108
    '
    'Panel1
    '
    Me.Panel1.BackColor = System.Drawing.Color.Black
    Me.Panel1.Controls.Add(Me.Label2)
    Me.Panel1.Controls.Add(Me.TextBoxFrameRate)
    Me.Panel1.Controls.Add(Me.Radio320)
    Me.Panel1.Controls.Add(Me.Radio640)
    Me.Panel1.Controls.Add(Me.TextBox2)
    Me.Panel1.Controls.Add(Me.CheckBox1)
    Me.Panel1.Controls.Add(Me.Label6)
    Me.Panel1.Controls.Add(Me.abort)
    Me.Panel1.Controls.Add(Me.LabelExtra)
    Me.Panel1.Controls.Add(Me.tmpp)
    Me.Panel1.Controls.Add(Me.Reset)
    Me.Panel1.Controls.Add(Me.Label5)
    Me.Panel1.Controls.Add(Me.Label3)
    Me.Panel1.Controls.Add(Me.loadQTMovie)
    Me.Panel1.Controls.Add(Me.TextBox8)
    Me.Panel1.Controls.Add(Me.adressevideo)
    Me.Panel1.Controls.Add(Me.nbimages)
    Me.Panel1.Controls.Add(Me.operation)
    Me.Panel1.Controls.Add(Me.TextBox4)
    Me.Panel1.Controls.Add(Me.barretotal)
    Me.Panel1.Controls.Add(Me.bpause)
    Me.Panel1.Controls.Add(Me.bstop)
    Me.Panel1.Controls.Add(Me.tol)
    Me.Panel1.Controls.Add(Me.bplay)
    Me.Panel1.Controls.Add(Me.Label4)
    Me.Panel1.Controls.Add(Me.Label1)
    Me.Panel1.Controls.Add(Me.charger)
    Me.Panel1.Controls.Add(Me.txtnbtiles)
    Me.Panel1.Controls.Add(Me.toll)
    Me.Panel1.Controls.Add(Me.compression)
    Me.Panel1.ForeColor = System.Drawing.Color.White
    Me.Panel1.Location = New System.Drawing.Point(0, 0)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(320, 520)
    Me.Panel1.TabIndex = 110
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(7, 393)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(261, 43)
    Me.Label2.TabIndex = 175
    Me.Label2.Text = "Pictures and quicktime movies must be 320 x 240. Quicktime movies must be 25 fps." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
    '
    'TextBoxFrameRate
    '
    Me.TextBoxFrameRate.BackColor = System.Drawing.Color.White
    Me.TextBoxFrameRate.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBoxFrameRate.Enabled = False
    Me.TextBoxFrameRate.ForeColor = System.Drawing.Color.Black
    Me.TextBoxFrameRate.Location = New System.Drawing.Point(256, 309)
    Me.TextBoxFrameRate.Name = "TextBoxFrameRate"
    Me.TextBoxFrameRate.Size = New System.Drawing.Size(56, 13)
    Me.TextBoxFrameRate.TabIndex = 174
    Me.TextBoxFrameRate.Text = "frameRate"
    Me.TextBoxFrameRate.Visible = False
    '
    'Radio320
    '
    Me.Radio320.AutoSize = True
    Me.Radio320.Checked = True
    Me.Radio320.Location = New System.Drawing.Point(9, 179)
    Me.Radio320.Name = "Radio320"
    Me.Radio320.Size = New System.Drawing.Size(150, 17)
    Me.Radio320.TabIndex = 173
    Me.Radio320.TabStop = True
    Me.Radio320.Text = "320x240 (Pikix or PS24VJ)"
    Me.Radio320.UseVisualStyleBackColor = True
    '
    'Radio640
    '
    Me.Radio640.AutoSize = True
    Me.Radio640.Location = New System.Drawing.Point(181, 179)
    Me.Radio640.Name = "Radio640"
    Me.Radio640.Size = New System.Drawing.Size(135, 17)
    Me.Radio640.TabIndex = 172
    Me.Radio640.TabStop = True
    Me.Radio640.Text = "640x480 (PS24VJ only)"
    Me.Radio640.UseVisualStyleBackColor = True
    '
    'TextBox2
    '
    Me.TextBox2.BackColor = System.Drawing.Color.Black
    Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox2.Enabled = False
    Me.TextBox2.ForeColor = System.Drawing.Color.DeepPink
    Me.TextBox2.Location = New System.Drawing.Point(8, 16)
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Size = New System.Drawing.Size(221, 13)
    Me.TextBox2.TabIndex = 171
    Me.TextBox2.Text = "video compression tool for Pikix and PS24VJ"
    '
    'CheckBox1
    '
    Me.CheckBox1.AutoSize = True
    Me.CheckBox1.Location = New System.Drawing.Point(10, 149)
    Me.CheckBox1.Name = "CheckBox1"
    Me.CheckBox1.Size = New System.Drawing.Size(202, 17)
    Me.CheckBox1.TabIndex = 170
    Me.CheckBox1.Text = "encode alpha channel (png files only)"
    Me.CheckBox1.UseVisualStyleBackColor = True
    '
    'Label6
    '
    Me.Label6.BackColor = System.Drawing.Color.Transparent
    Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.Label6.Location = New System.Drawing.Point(6, 471)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(295, 16)
    Me.Label6.TabIndex = 164
    Me.Label6.Text = "released on 27th April 2009 ~ updated sept 2010"
    Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'abort
    '
    Me.abort.AccessibleName = ""
    Me.abort.BackColor = System.Drawing.Color.Orchid
    Me.abort.ForeColor = System.Drawing.Color.White
    Me.abort.Location = New System.Drawing.Point(258, 205)
    Me.abort.Name = "abort"
    Me.abort.Size = New System.Drawing.Size(54, 24)
    Me.abort.TabIndex = 157
    Me.abort.Text = "abort"
    Me.abort.UseVisualStyleBackColor = False
    '
    'LabelExtra
    '
    Me.LabelExtra.BackColor = System.Drawing.Color.Black
    Me.LabelExtra.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.LabelExtra.ForeColor = System.Drawing.Color.Orchid
    Me.LabelExtra.Location = New System.Drawing.Point(189, 446)
    Me.LabelExtra.Name = "LabelExtra"
    Me.LabelExtra.Size = New System.Drawing.Size(112, 25)
    Me.LabelExtra.TabIndex = 161
    Me.LabelExtra.Text = "-"
    Me.LabelExtra.Visible = False
    '
    'tmpp
    '
    Me.tmpp.Location = New System.Drawing.Point(6, 456)
    Me.tmpp.Name = "tmpp"
    Me.tmpp.Size = New System.Drawing.Size(100, 15)
    Me.tmpp.TabIndex = 169
    Me.tmpp.Text = "Label7"
    Me.tmpp.Visible = False
    '
    'Reset
    '
    Me.Reset.AccessibleName = ""
    Me.Reset.BackColor = System.Drawing.Color.Orchid
    Me.Reset.ForeColor = System.Drawing.Color.White
    Me.Reset.Location = New System.Drawing.Point(198, 205)
    Me.Reset.Name = "Reset"
    Me.Reset.Size = New System.Drawing.Size(54, 24)
    Me.Reset.TabIndex = 156
    Me.Reset.Text = "reset"
    Me.Reset.UseVisualStyleBackColor = False
    '
    'Label5
    '
    Me.Label5.BackColor = System.Drawing.Color.LightGray
    Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label5.ForeColor = System.Drawing.Color.Red
    Me.Label5.Location = New System.Drawing.Point(133, 327)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(112, 20)
    Me.Label5.TabIndex = 168
    Me.Label5.Text = "max frames: 250 "
    Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'Label3
    '
    Me.Label3.BackColor = System.Drawing.Color.LightGray
    Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.ForeColor = System.Drawing.Color.Red
    Me.Label3.Location = New System.Drawing.Point(9, 327)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(112, 20)
    Me.Label3.TabIndex = 163
    Me.Label3.Text = "max tiles: 65 000 "
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'loadQTMovie
    '
    Me.loadQTMovie.AccessibleName = ""
    Me.loadQTMovie.BackColor = System.Drawing.Color.Orchid
    Me.loadQTMovie.ForeColor = System.Drawing.Color.Black
    Me.loadQTMovie.Location = New System.Drawing.Point(166, 42)
    Me.loadQTMovie.Name = "loadQTMovie"
    Me.loadQTMovie.Size = New System.Drawing.Size(148, 24)
    Me.loadQTMovie.TabIndex = 153
    Me.loadQTMovie.Text = "load a video"
    Me.loadQTMovie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.loadQTMovie.UseVisualStyleBackColor = False
    '
    'adressevideo
    '
    Me.adressevideo.AllowDrop = True
    Me.adressevideo.Location = New System.Drawing.Point(8, 73)
    Me.adressevideo.Name = "adressevideo"
    Me.adressevideo.Size = New System.Drawing.Size(304, 20)
    Me.adressevideo.TabIndex = 152
    Me.adressevideo.Text = "k17 file name"
    '
    'operation
    '
    Me.operation.BackColor = System.Drawing.Color.Black
    Me.operation.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.operation.Enabled = False
    Me.operation.ForeColor = System.Drawing.Color.Gainsboro
    Me.operation.Location = New System.Drawing.Point(8, 234)
    Me.operation.Name = "operation"
    Me.operation.Size = New System.Drawing.Size(184, 13)
    Me.operation.TabIndex = 68
    Me.operation.Text = "current operation"
    '
    'barretotal
    '
    Me.barretotal.Location = New System.Drawing.Point(8, 277)
    Me.barretotal.Name = "barretotal"
    Me.barretotal.Size = New System.Drawing.Size(304, 20)
    Me.barretotal.TabIndex = 67
    '
    'tol
    '
    Me.tol.BackColor = System.Drawing.Color.Black
    Me.tol.Location = New System.Drawing.Point(8, 123)
    Me.tol.Maximum = 9
    Me.tol.Name = "tol"
    Me.tol.Size = New System.Drawing.Size(304, 42)
    Me.tol.TabIndex = 65
    Me.tol.Value = 1
    '
    'Label4
    '
    Me.Label4.ForeColor = System.Drawing.Color.Gainsboro
    Me.Label4.Location = New System.Drawing.Point(8, 105)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(260, 20)
    Me.Label4.TabIndex = 57
    Me.Label4.Text = "compression rate : 0 = perfect, 9 = ugly"
    '
    'charger
    '
    Me.charger.AccessibleName = ""
    Me.charger.BackColor = System.Drawing.Color.Orchid
    Me.charger.ForeColor = System.Drawing.Color.Black
    Me.charger.Location = New System.Drawing.Point(8, 42)
    Me.charger.Name = "charger"
    Me.charger.Size = New System.Drawing.Size(148, 24)
    Me.charger.TabIndex = 1
    Me.charger.Text = "load pictures"
    Me.charger.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.charger.UseVisualStyleBackColor = False
    '
    'toll
    '
    Me.toll.ForeColor = System.Drawing.Color.Gainsboro
    Me.toll.Location = New System.Drawing.Point(277, 104)
    Me.toll.Name = "toll"
    Me.toll.Size = New System.Drawing.Size(24, 42)
    Me.toll.TabIndex = 56
    Me.toll.Text = "1"
    Me.toll.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'compression
    '
    Me.compression.BackColor = System.Drawing.Color.DeepPink
    Me.compression.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.compression.ForeColor = System.Drawing.Color.White
    Me.compression.Location = New System.Drawing.Point(8, 205)
    Me.compression.Name = "compression"
    Me.compression.Size = New System.Drawing.Size(104, 24)
    Me.compression.TabIndex = 63
    Me.compression.Text = "start compression"
    Me.compression.UseVisualStyleBackColor = False
    '
    'imag
    '
    Me.imag.AccessibleName = "imag"
    Me.imag.BackColor = System.Drawing.Color.Black
    Me.imag.BackgroundImage = CType(resources.GetObject("imag.BackgroundImage"), System.Drawing.Image)
    Me.imag.Image = CType(resources.GetObject("imag.Image"), System.Drawing.Image)
    Me.imag.Location = New System.Drawing.Point(330, 10)
    Me.imag.Name = "imag"
    Me.imag.Size = New System.Drawing.Size(320, 240)
    Me.imag.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.imag.TabIndex = 105
    Me.imag.TabStop = False
    '
    'nomimage
    '
    Me.nomimage.BackColor = System.Drawing.Color.Transparent
    Me.nomimage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.nomimage.ForeColor = System.Drawing.Color.Black
    Me.nomimage.Location = New System.Drawing.Point(18, 32)
    Me.nomimage.Name = "nomimage"
    Me.nomimage.Size = New System.Drawing.Size(184, 16)
    Me.nomimage.TabIndex = 165
    '
    'QTMovie
    '
    Me.QTMovie.Enabled = True
    Me.QTMovie.Location = New System.Drawing.Point(330, 10)
    Me.QTMovie.Name = "QTMovie"
    Me.QTMovie.OcxState = CType(resources.GetObject("QTMovie.OcxState"), System.Windows.Forms.AxHost.State)
    Me.QTMovie.Size = New System.Drawing.Size(222, 234)
    Me.QTMovie.TabIndex = 167
    '
    'gp2x
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
    Me.ClientSize = New System.Drawing.Size(658, 513)
    Me.Controls.Add(Me.QTMovie)
    Me.Controls.Add(Me.TextBox1)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.imag)
    Me.Controls.Add(Me.nomimage)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "gp2x"
    Me.Text = "selvelor codec v17 Update 1"
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    CType(Me.tol, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.imag, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.QTMovie, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents nomimage As System.Windows.Forms.Label
  Friend WithEvents QTMovie As AxQTOControlLib.AxQTControl
  Friend WithEvents loadQTMovie As System.Windows.Forms.Button
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
  Friend WithEvents tmpp As System.Windows.Forms.Label
  Friend WithEvents Radio320 As System.Windows.Forms.RadioButton
  Friend WithEvents Radio640 As System.Windows.Forms.RadioButton
  Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxFrameRate As System.Windows.Forms.TextBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
  Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
  Friend WithEvents nbimages As System.Windows.Forms.TextBox
  Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents bpause As System.Windows.Forms.Button
  Friend WithEvents bstop As System.Windows.Forms.Button
  Friend WithEvents bplay As System.Windows.Forms.Button
  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtnbtiles As System.Windows.Forms.TextBox
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents barretotal As System.Windows.Forms.ProgressBar
  Friend WithEvents tol As System.Windows.Forms.TrackBar
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents charger As System.Windows.Forms.Button
  Friend WithEvents toll As System.Windows.Forms.Label
  Friend WithEvents compression As System.Windows.Forms.Button
  Friend WithEvents imag As System.Windows.Forms.PictureBox
  Friend WithEvents operation As System.Windows.Forms.TextBox
  Friend WithEvents Reset As System.Windows.Forms.Button
  Friend WithEvents abort As System.Windows.Forms.Button
  Friend WithEvents adressevideo As System.Windows.Forms.TextBox
  Friend WithEvents LabelExtra As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
