Partial Class Form1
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

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    Private WithEvents fallingblocksShapeBoard2 As FallingBlocks.FallingBlocksBoard
    Private fallingblocksShapeShape6 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape7 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape8 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape9 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape10 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape11 As FallingBlocks.FallingBlocksShape
    Private fallingblocksShapeShape12 As FallingBlocks.FallingBlocksShape
    Private label1 As System.Windows.Forms.Label
    Private WithEvents cbSmoothAnimation As System.Windows.Forms.CheckBox
    Private WithEvents cbPreview As System.Windows.Forms.CheckBox
    Private gBCellShape As System.Windows.Forms.GroupBox
    Private WithEvents rbSquare As System.Windows.Forms.RadioButton
    Private WithEvents rbBall As System.Windows.Forms.RadioButton
    Private WithEvents rbDiamond As System.Windows.Forms.RadioButton
    Private gbRowAnimation As System.Windows.Forms.GroupBox
    Private WithEvents rbFadeOut As System.Windows.Forms.RadioButton
    Private WithEvents rbSinkIn As System.Windows.Forms.RadioButton
    Private WithEvents rbSlideOff As System.Windows.Forms.RadioButton
    Private WithEvents rbBlink As System.Windows.Forms.RadioButton
    Private WithEvents cbObstacle As System.Windows.Forms.CheckBox
    Private WithEvents tbTetrisDelay As System.Windows.Forms.TrackBar
    Private WithEvents rbTriangle As System.Windows.Forms.RadioButton
    Private fallingBlocksShape1 As FallingBlocks.FallingBlocksShape
    Private WithEvents rbSuckIn As System.Windows.Forms.RadioButton
    Private WithEvents rbExplode As System.Windows.Forms.RadioButton
    Private WithEvents rbRandom As System.Windows.Forms.RadioButton
    Private WithEvents cbGridLines As System.Windows.Forms.CheckBox
    Private WithEvents cbSoundOn As System.Windows.Forms.CheckBox
    Private WithEvents cbBackgroundMusic As System.Windows.Forms.CheckBox
    Private toolTip1 As System.Windows.Forms.ToolTip

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.cbSmoothAnimation = New System.Windows.Forms.CheckBox()
        Me.cbPreview = New System.Windows.Forms.CheckBox()
        Me.gBCellShape = New System.Windows.Forms.GroupBox()
        Me.rbDiamond = New System.Windows.Forms.RadioButton()
        Me.rbTriangle = New System.Windows.Forms.RadioButton()
        Me.rbBall = New System.Windows.Forms.RadioButton()
        Me.rbSquare = New System.Windows.Forms.RadioButton()
        Me.gbRowAnimation = New System.Windows.Forms.GroupBox()
        Me.rbRandom = New System.Windows.Forms.RadioButton()
        Me.rbExplode = New System.Windows.Forms.RadioButton()
        Me.rbSuckIn = New System.Windows.Forms.RadioButton()
        Me.rbFadeOut = New System.Windows.Forms.RadioButton()
        Me.rbSinkIn = New System.Windows.Forms.RadioButton()
        Me.rbSlideOff = New System.Windows.Forms.RadioButton()
        Me.rbBlink = New System.Windows.Forms.RadioButton()
        Me.tbTetrisDelay = New System.Windows.Forms.TrackBar()
        Me.label1 = New System.Windows.Forms.Label()
        Me.cbObstacle = New System.Windows.Forms.CheckBox()
        Me.cbGridLines = New System.Windows.Forms.CheckBox()
        Me.cbSoundOn = New System.Windows.Forms.CheckBox()
        Me.cbBackgroundMusic = New System.Windows.Forms.CheckBox()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fallingblocksShapeShape6 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeBoard2 = New FallingBlocks.FallingBlocksBoard()
        Me.fallingBlocksShape1 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape12 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape11 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape9 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape10 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape8 = New FallingBlocks.FallingBlocksShape()
        Me.fallingblocksShapeShape7 = New FallingBlocks.FallingBlocksShape()
        Me.gBCellShape.SuspendLayout()
        Me.gbRowAnimation.SuspendLayout()
        CType(Me.tbTetrisDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fallingblocksShapeBoard2.SuspendLayout()
        CType(Me.fallingBlocksShape1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fallingblocksShapeShape7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbSmoothAnimation
        '
        Me.cbSmoothAnimation.Checked = True
        Me.cbSmoothAnimation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSmoothAnimation.Location = New System.Drawing.Point(224, 64)
        Me.cbSmoothAnimation.Name = "cbSmoothAnimation"
        Me.cbSmoothAnimation.Size = New System.Drawing.Size(128, 24)
        Me.cbSmoothAnimation.TabIndex = 2
        Me.cbSmoothAnimation.Text = "Smooth Animation"
        '
        'cbPreview
        '
        Me.cbPreview.Checked = True
        Me.cbPreview.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPreview.Location = New System.Drawing.Point(224, 88)
        Me.cbPreview.Name = "cbPreview"
        Me.cbPreview.Size = New System.Drawing.Size(75, 24)
        Me.cbPreview.TabIndex = 4
        Me.cbPreview.Text = "Preview"
        '
        'gBCellShape
        '
        Me.gBCellShape.Controls.Add(Me.rbDiamond)
        Me.gBCellShape.Controls.Add(Me.rbTriangle)
        Me.gBCellShape.Controls.Add(Me.rbBall)
        Me.gBCellShape.Controls.Add(Me.rbSquare)
        Me.gBCellShape.Location = New System.Drawing.Point(216, 120)
        Me.gBCellShape.Name = "gBCellShape"
        Me.gBCellShape.Size = New System.Drawing.Size(144, 119)
        Me.gBCellShape.TabIndex = 5
        Me.gBCellShape.TabStop = False
        Me.gBCellShape.Text = "Cell Shape"
        '
        'rbDiamond
        '
        Me.rbDiamond.Location = New System.Drawing.Point(13, 93)
        Me.rbDiamond.Name = "rbDiamond"
        Me.rbDiamond.Size = New System.Drawing.Size(104, 24)
        Me.rbDiamond.TabIndex = 3
        Me.rbDiamond.Text = "Diamond"
        '
        'rbTriangle
        '
        Me.rbTriangle.Location = New System.Drawing.Point(13, 69)
        Me.rbTriangle.Name = "rbTriangle"
        Me.rbTriangle.Size = New System.Drawing.Size(104, 24)
        Me.rbTriangle.TabIndex = 2
        Me.rbTriangle.Text = "Triangle"
        '
        'rbBall
        '
        Me.rbBall.Location = New System.Drawing.Point(13, 45)
        Me.rbBall.Name = "rbBall"
        Me.rbBall.Size = New System.Drawing.Size(104, 24)
        Me.rbBall.TabIndex = 1
        Me.rbBall.Text = "Ball"
        '
        'rbSquare
        '
        Me.rbSquare.Checked = True
        Me.rbSquare.Location = New System.Drawing.Point(13, 21)
        Me.rbSquare.Name = "rbSquare"
        Me.rbSquare.Size = New System.Drawing.Size(104, 24)
        Me.rbSquare.TabIndex = 0
        Me.rbSquare.TabStop = True
        Me.rbSquare.Text = "Square"
        '
        'gbRowAnimation
        '
        Me.gbRowAnimation.Controls.Add(Me.rbRandom)
        Me.gbRowAnimation.Controls.Add(Me.rbExplode)
        Me.gbRowAnimation.Controls.Add(Me.rbSuckIn)
        Me.gbRowAnimation.Controls.Add(Me.rbFadeOut)
        Me.gbRowAnimation.Controls.Add(Me.rbSinkIn)
        Me.gbRowAnimation.Controls.Add(Me.rbSlideOff)
        Me.gbRowAnimation.Controls.Add(Me.rbBlink)
        Me.gbRowAnimation.Location = New System.Drawing.Point(215, 245)
        Me.gbRowAnimation.Name = "gbRowAnimation"
        Me.gbRowAnimation.Size = New System.Drawing.Size(144, 202)
        Me.gbRowAnimation.TabIndex = 6
        Me.gbRowAnimation.TabStop = False
        Me.gbRowAnimation.Text = "Row Removal Animation"
        '
        'rbRandom
        '
        Me.rbRandom.Checked = True
        Me.rbRandom.Location = New System.Drawing.Point(16, 168)
        Me.rbRandom.Name = "rbRandom"
        Me.rbRandom.Size = New System.Drawing.Size(104, 24)
        Me.rbRandom.TabIndex = 6
        Me.rbRandom.TabStop = True
        Me.rbRandom.Text = "Random"
        '
        'rbExplode
        '
        Me.rbExplode.Location = New System.Drawing.Point(16, 144)
        Me.rbExplode.Name = "rbExplode"
        Me.rbExplode.Size = New System.Drawing.Size(104, 24)
        Me.rbExplode.TabIndex = 5
        Me.rbExplode.Text = "Explode"
        '
        'rbSuckIn
        '
        Me.rbSuckIn.Location = New System.Drawing.Point(16, 120)
        Me.rbSuckIn.Name = "rbSuckIn"
        Me.rbSuckIn.Size = New System.Drawing.Size(104, 24)
        Me.rbSuckIn.TabIndex = 4
        Me.rbSuckIn.Text = "Suck In"
        '
        'rbFadeOut
        '
        Me.rbFadeOut.Location = New System.Drawing.Point(16, 96)
        Me.rbFadeOut.Name = "rbFadeOut"
        Me.rbFadeOut.Size = New System.Drawing.Size(104, 24)
        Me.rbFadeOut.TabIndex = 3
        Me.rbFadeOut.Text = "Fade Out"
        '
        'rbSinkIn
        '
        Me.rbSinkIn.Location = New System.Drawing.Point(16, 72)
        Me.rbSinkIn.Name = "rbSinkIn"
        Me.rbSinkIn.Size = New System.Drawing.Size(104, 24)
        Me.rbSinkIn.TabIndex = 2
        Me.rbSinkIn.Text = "Sink In"
        '
        'rbSlideOff
        '
        Me.rbSlideOff.Location = New System.Drawing.Point(16, 48)
        Me.rbSlideOff.Name = "rbSlideOff"
        Me.rbSlideOff.Size = New System.Drawing.Size(104, 24)
        Me.rbSlideOff.TabIndex = 1
        Me.rbSlideOff.Text = "Slide Off"
        '
        'rbBlink
        '
        Me.rbBlink.Location = New System.Drawing.Point(16, 24)
        Me.rbBlink.Name = "rbBlink"
        Me.rbBlink.Size = New System.Drawing.Size(104, 24)
        Me.rbBlink.TabIndex = 0
        Me.rbBlink.Text = "Blink"
        '
        'tbTetrisDelay
        '
        Me.tbTetrisDelay.Location = New System.Drawing.Point(224, 466)
        Me.tbTetrisDelay.Maximum = 1000
        Me.tbTetrisDelay.Minimum = 100
        Me.tbTetrisDelay.Name = "tbTetrisDelay"
        Me.tbTetrisDelay.Size = New System.Drawing.Size(128, 45)
        Me.tbTetrisDelay.SmallChange = 100
        Me.tbTetrisDelay.TabIndex = 7
        Me.tbTetrisDelay.TickFrequency = 100
        Me.tbTetrisDelay.Value = 800
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(224, 450)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(136, 13)
        Me.label1.TabIndex = 8
        Me.label1.Text = "FallingBlocks Delay "
        '
        'cbObstacle
        '
        Me.cbObstacle.Location = New System.Drawing.Point(227, 515)
        Me.cbObstacle.Name = "cbObstacle"
        Me.cbObstacle.Size = New System.Drawing.Size(104, 15)
        Me.cbObstacle.TabIndex = 9
        Me.cbObstacle.Text = "Obstacles"
        '
        'cbGridLines
        '
        Me.cbGridLines.Checked = True
        Me.cbGridLines.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbGridLines.Location = New System.Drawing.Point(227, 541)
        Me.cbGridLines.Name = "cbGridLines"
        Me.cbGridLines.Size = New System.Drawing.Size(104, 15)
        Me.cbGridLines.TabIndex = 10
        Me.cbGridLines.TabStop = False
        Me.cbGridLines.Text = "Show Grid Lines"
        '
        'cbSoundOn
        '
        Me.cbSoundOn.Checked = True
        Me.cbSoundOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSoundOn.Location = New System.Drawing.Point(291, 88)
        Me.cbSoundOn.Name = "cbSoundOn"
        Me.cbSoundOn.Size = New System.Drawing.Size(66, 24)
        Me.cbSoundOn.TabIndex = 11
        Me.cbSoundOn.Text = "Sound"
        '
        'cbBackgroundMusic
        '
        Me.cbBackgroundMusic.Location = New System.Drawing.Point(8, 541)
        Me.cbBackgroundMusic.Name = "cbBackgroundMusic"
        Me.cbBackgroundMusic.Size = New System.Drawing.Size(160, 16)
        Me.cbBackgroundMusic.TabIndex = 11
        Me.cbBackgroundMusic.TabStop = False
        Me.cbBackgroundMusic.Text = "Background Muisc"
        '
        'fallingblocksShapeShape6
        '
        Me.fallingblocksShapeShape6.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape6.BlockSize = 25
        Me.fallingblocksShapeShape6.FallingBlocksColor = System.Drawing.Color.Red
        Me.fallingblocksShapeShape6.Location = New System.Drawing.Point(224, 12)
        Me.fallingblocksShapeShape6.Name = "fallingblocksShapeShape6"
        Me.fallingblocksShapeShape6.ShapeType = FallingBlocks.FallingBlocksShapeType._2x3
        Me.fallingblocksShapeShape6.Size = New System.Drawing.Size(75, 50)
        Me.fallingblocksShapeShape6.TabIndex = 1
        Me.fallingblocksShapeShape6.TabStop = False
        Me.fallingblocksShapeShape6.Visible = False
        '
        'fallingblocksShapeBoard2
        '
        Me.fallingblocksShapeBoard2.BackColor = System.Drawing.Color.Black
        Me.fallingblocksShapeBoard2.BackgroundImage = CType(resources.GetObject("fallingblocksShapeBoard2.BackgroundImage"), System.Drawing.Image)
        Me.fallingblocksShapeBoard2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fallingblocksShapeBoard2.CellShape = FallingBlocks.CellShapeType.Square
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingBlocksShape1)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape12)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape11)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape9)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape10)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape8)
        Me.fallingblocksShapeBoard2.Controls.Add(Me.fallingblocksShapeShape7)
        Me.fallingblocksShapeBoard2.DownKey = FallingBlocks.FallingBlocksKeys.Down
        Me.fallingblocksShapeBoard2.EndKey = FallingBlocks.FallingBlocksKeys.E
        Me.fallingblocksShapeBoard2.FallingBlocksBlockSize = 25
        Me.fallingblocksShapeBoard2.FallingBlocksColumns = 8
        Me.fallingblocksShapeBoard2.FallingBlocksDelay = 500
        Me.fallingblocksShapeBoard2.FallingBlocksRows = 21
        Me.fallingblocksShapeBoard2.FallingBlocksTextColor = System.Drawing.Color.Yellow
        Me.fallingblocksShapeBoard2.GridLines = True
        Me.fallingblocksShapeBoard2.LeftKey = FallingBlocks.FallingBlocksKeys.Left
        Me.fallingblocksShapeBoard2.Location = New System.Drawing.Point(8, 8)
        Me.fallingblocksShapeBoard2.Name = "fallingblocksShapeBoard2"
        Me.fallingblocksShapeBoard2.PauseKey = FallingBlocks.FallingBlocksKeys.Space
        Me.fallingblocksShapeBoard2.PreviewFallingBlocksShape = Me.fallingblocksShapeShape6
        Me.fallingblocksShapeBoard2.RightKey = FallingBlocks.FallingBlocksKeys.Right
        Me.fallingblocksShapeBoard2.RotateKey = FallingBlocks.FallingBlocksKeys.Up
        Me.fallingblocksShapeBoard2.RowRemovalAnimation = FallingBlocks.RowRemovalAnimationType.Random
        Me.fallingblocksShapeBoard2.Score = 0
        Me.fallingblocksShapeBoard2.Size = New System.Drawing.Size(201, 526)
        Me.fallingblocksShapeBoard2.SmoothAnimation = True
        Me.fallingblocksShapeBoard2.SoundOn = True
        Me.fallingblocksShapeBoard2.StartKey = FallingBlocks.FallingBlocksKeys.S
        Me.fallingblocksShapeBoard2.TabIndex = 0
        Me.fallingblocksShapeBoard2.ToCreateObstacles = False
        '
        'fallingBlocksShape1
        '
        Me.fallingBlocksShape1.BackColor = System.Drawing.Color.Transparent
        Me.fallingBlocksShape1.BlockSize = 25
        Me.fallingBlocksShape1.FallingBlocksColor = System.Drawing.Color.Khaki
        Me.fallingBlocksShape1.Location = New System.Drawing.Point(115, 180)
        Me.fallingBlocksShape1.Name = "fallingBlocksShape1"
        Me.fallingBlocksShape1.ShapeType = FallingBlocks.FallingBlocksShapeType._Zig
        Me.fallingBlocksShape1.Size = New System.Drawing.Size(75, 50)
        Me.fallingBlocksShape1.TabIndex = 7
        Me.fallingBlocksShape1.TabStop = False
        Me.fallingBlocksShape1.Visible = False
        '
        'fallingblocksShapeShape12
        '
        Me.fallingblocksShapeShape12.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape12.BlockSize = 25
        Me.fallingblocksShapeShape12.FallingBlocksColor = System.Drawing.Color.Lime
        Me.fallingblocksShapeShape12.Location = New System.Drawing.Point(24, 16)
        Me.fallingblocksShapeShape12.Name = "fallingblocksShapeShape12"
        Me.fallingblocksShapeShape12.ShapeType = FallingBlocks.FallingBlocksShapeType._1x3
        Me.fallingblocksShapeShape12.Size = New System.Drawing.Size(75, 25)
        Me.fallingblocksShapeShape12.TabIndex = 6
        Me.fallingblocksShapeShape12.TabStop = False
        Me.fallingblocksShapeShape12.Visible = False
        '
        'fallingblocksShapeShape11
        '
        Me.fallingblocksShapeShape11.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape11.BlockSize = 25
        Me.fallingblocksShapeShape11.FallingBlocksColor = System.Drawing.Color.Red
        Me.fallingblocksShapeShape11.Location = New System.Drawing.Point(24, 168)
        Me.fallingblocksShapeShape11.Name = "fallingblocksShapeShape11"
        Me.fallingblocksShapeShape11.ShapeType = FallingBlocks.FallingBlocksShapeType._2x3
        Me.fallingblocksShapeShape11.Size = New System.Drawing.Size(75, 50)
        Me.fallingblocksShapeShape11.TabIndex = 5
        Me.fallingblocksShapeShape11.TabStop = False
        Me.fallingblocksShapeShape11.Visible = False
        '
        'fallingblocksShapeShape9
        '
        Me.fallingblocksShapeShape9.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape9.BlockSize = 25
        Me.fallingblocksShapeShape9.FallingBlocksColor = System.Drawing.Color.HotPink
        Me.fallingblocksShapeShape9.Location = New System.Drawing.Point(103, 100)
        Me.fallingblocksShapeShape9.Name = "fallingblocksShapeShape9"
        Me.fallingblocksShapeShape9.ShapeType = FallingBlocks.FallingBlocksShapeType.Z
        Me.fallingblocksShapeShape9.Size = New System.Drawing.Size(75, 50)
        Me.fallingblocksShapeShape9.TabIndex = 3
        Me.fallingblocksShapeShape9.TabStop = False
        Me.fallingblocksShapeShape9.Visible = False
        '
        'fallingblocksShapeShape10
        '
        Me.fallingblocksShapeShape10.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape10.BlockSize = 25
        Me.fallingblocksShapeShape10.FallingBlocksColor = System.Drawing.Color.Yellow
        Me.fallingblocksShapeShape10.Location = New System.Drawing.Point(24, 317)
        Me.fallingblocksShapeShape10.Name = "fallingblocksShapeShape10"
        Me.fallingblocksShapeShape10.ShapeType = FallingBlocks.FallingBlocksShapeType._3x2
        Me.fallingblocksShapeShape10.Size = New System.Drawing.Size(75, 50)
        Me.fallingblocksShapeShape10.TabIndex = 4
        Me.fallingblocksShapeShape10.TabStop = False
        Me.fallingblocksShapeShape10.Visible = False
        '
        'fallingblocksShapeShape8
        '
        Me.fallingblocksShapeShape8.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape8.BlockSize = 25
        Me.fallingblocksShapeShape8.FallingBlocksColor = System.Drawing.Color.Orange
        Me.fallingblocksShapeShape8.Location = New System.Drawing.Point(24, 235)
        Me.fallingblocksShapeShape8.Name = "fallingblocksShapeShape8"
        Me.fallingblocksShapeShape8.ShapeType = FallingBlocks.FallingBlocksShapeType.L
        Me.fallingblocksShapeShape8.Size = New System.Drawing.Size(75, 50)
        Me.fallingblocksShapeShape8.TabIndex = 2
        Me.fallingblocksShapeShape8.TabStop = False
        Me.fallingblocksShapeShape8.Visible = False
        '
        'fallingblocksShapeShape7
        '
        Me.fallingblocksShapeShape7.BackColor = System.Drawing.Color.Transparent
        Me.fallingblocksShapeShape7.BlockSize = 25
        Me.fallingblocksShapeShape7.FallingBlocksColor = System.Drawing.Color.Aqua
        Me.fallingblocksShapeShape7.Location = New System.Drawing.Point(24, 112)
        Me.fallingblocksShapeShape7.Name = "fallingblocksShapeShape7"
        Me.fallingblocksShapeShape7.ShapeType = FallingBlocks.FallingBlocksShapeType._2x2
        Me.fallingblocksShapeShape7.Size = New System.Drawing.Size(50, 50)
        Me.fallingblocksShapeShape7.TabIndex = 1
        Me.fallingblocksShapeShape7.TabStop = False
        Me.fallingblocksShapeShape7.Visible = False
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(376, 563)
        Me.Controls.Add(Me.cbBackgroundMusic)
        Me.Controls.Add(Me.cbSoundOn)
        Me.Controls.Add(Me.cbGridLines)
        Me.Controls.Add(Me.cbObstacle)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.tbTetrisDelay)
        Me.Controls.Add(Me.gbRowAnimation)
        Me.Controls.Add(Me.gBCellShape)
        Me.Controls.Add(Me.cbPreview)
        Me.Controls.Add(Me.cbSmoothAnimation)
        Me.Controls.Add(Me.fallingblocksShapeShape6)
        Me.Controls.Add(Me.fallingblocksShapeBoard2)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Test FallingBlocks Board and Shape"
        Me.gBCellShape.ResumeLayout(False)
        Me.gbRowAnimation.ResumeLayout(False)
        CType(Me.tbTetrisDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fallingblocksShapeBoard2.ResumeLayout(False)
        Me.fallingblocksShapeBoard2.PerformLayout()
        CType(Me.fallingBlocksShape1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fallingblocksShapeShape7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
