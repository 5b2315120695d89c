' Runs a falling-blocks game inside a Panel. A grid of Cell objects records the landed blocks, and
' the falling piece _ts sits on top of it as a child FallingBlocksShape control. timer1 moves the
' piece down one cell at a time; in smooth mode it hands over to timer2, which moves the piece one
' pixel at a time. When the piece can fall no further, TestRemoveShape writes it into the grid,
' CheckLines animates and removes full rows, and LaunchNextPiece promotes the preview piece.
' DrawBoard repaints the board from three image copies: _unscaledbase, _cleanbase and _baseimage.
' The row animations paint straight onto BackgroundImage and use _baseimage as the empty backdrop.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Windows.Forms
Imports Particles

Public Class FallingBlocksBoard
    Inherits Panel

    ''' <summary>
    ''' Holds the FallingBlocksShape children found when the control is created. NewShape copies a
    ''' random entry from this list; when the list is empty, it picks from every shape type instead.
    ''' </summary>
    Dim arrShape As New ArrayList
    ''' <summary>
    ''' Indexed as (column, row). Avail = False marks an occupied cell. initBoard builds a fresh
    ''' array each time the size changes, so any landed blocks are lost.
    ''' </summary>
    Dim _cells As Cell(,)
    'Game Params
    Private _size As Size
    ''' <summary>
    ''' _previewcontrol is an external display of the next piece. _preview is that next piece, and
    ''' _ts is the piece now falling, which is a child control only while it falls.
    ''' </summary>
    Dim _previewcontrol As FallingBlocksShape = Nothing
    Dim _preview As FallingBlocksShape
    Dim _ts As FallingBlocksShape
    ''' <summary>
    ''' Goes up by one for each removed row, plus 10 times the obstacle count whenever all the
    ''' obstacles are cleared.
    ''' </summary>
    Dim _score As Integer = 0
    Dim _blocksize As Integer = 25
    Dim _rows As Integer
    Dim _cols As Integer
    ''' <summary>
    ''' Kept between 100 and 1000 by FallingBlocksDelay. The timer intervals are derived from it.
    ''' </summary>
    Dim _delay As Integer = 800
    Dim _textcolor As Color = Color.Yellow
    ''' <summary>
    ''' _baseimage is _cleanbase with the grid lines and score added. It is rebuilt by each
    ''' DrawBoard, and animations copy from it to erase cells.
    ''' </summary>
    Dim _baseimage As Image = Nothing
    ''' <summary>
    ''' The backdrop scaled to the board, with no grid or text. DrawBoard clones it each time.
    ''' </summary>
    Dim _cleanbase As Image = Nothing
    ''' <summary>
    ''' The backdrop at its original size. initBoard rescales from it whenever the board dimensions
    ''' change.
    ''' </summary>
    Dim _unscaledbase As Image = Nothing
    ''' <summary>
    ''' StartGame sets active and clears the other two flags. EndGame and a failed spawn set
    ''' _gameover. Pausing toggles only while a game is active.
    ''' </summary>
    Dim _gameover As Boolean = False
    Dim _gamepaused As Boolean = False
    Dim _gameactive As Boolean = False
    ''' <summary>
    ''' Set in OnCreateControl. Until it is set, initBoard only rebuilds the grid and Size, and
    ''' skips obstacles, image scaling and preview handling.
    ''' </summary>
    Dim _created As Boolean = False
    ''' <summary>
    ''' The first initBoard after creation picks a random preview. Later calls rebuild _preview from
    ''' the preview control's type and colour.
    ''' </summary>
    Dim _justloaded As Boolean = True
    Dim _tocreateobstacles As Boolean = False
    ''' <summary>
    ''' The number of obstacle pieces CreateObstacles places. It grows by one after each full
    ''' clearing, and goes back to 1 on game over or when ToCreateObstacles is set.
    ''' </summary>
    Dim _obstaclenum As Integer = 1
    ''' <summary>
    ''' Sound players load only on the first StartGame. Later starts first fade out whatever blocks
    ''' remain.
    ''' </summary>
    Dim _firstrun As Boolean = True
    Dim _smoothanimation As Boolean = False
    Dim _showgrid As Boolean = False
    Dim _playsound As Boolean = False

    'game keys..
    Dim _leftkey As FallingBlocksKeys = FallingBlocksKeys.Left
    Dim _rightkey As FallingBlocksKeys = FallingBlocksKeys.Right
    Dim _downkey As FallingBlocksKeys = FallingBlocksKeys.Down
    Dim _rotatekey As FallingBlocksKeys = FallingBlocksKeys.Up
    Dim _pausekey As FallingBlocksKeys = FallingBlocksKeys.Space
    Dim _endkey As FallingBlocksKeys = FallingBlocksKeys.E
    Dim _startkey As FallingBlocksKeys = FallingBlocksKeys.S

    Dim _cellshape As CellShapeType = CellShapeType.Square
    Dim _rowremovalanimation As RowRemovalAnimationType = RowRemovalAnimationType.SlideOff
    ''' <summary>
    ''' Backing delegate for the custom GameOver event. It stays Nothing until a handler is added.
    ''' </summary>
    Private onGameOver As EventHandler
    'sound players...
    Dim _sndplayers As New List(Of FallingBlocksSoundPlayer)

    ''' <summary>
    ''' Hidden from the designer. Setting it does not redraw; the new value appears at the next
    ''' DrawBoard.
    ''' </summary>
    <Browsable(False)> _
    Public Property Score() As Integer
        Get
            Return _score
        End Get
        Set(ByVal Value As Integer)
            _score = Value
        End Set
    End Property
    ''' <summary>
    ''' textBox1_KeyDown compares keys by the names of their enum members. A FallingBlocksKeys value
    ''' only works if its name matches a Keys member name.
    ''' </summary>
    <Category("FallingBlocks Keys"), Description("Keyboard key to start game")> _
    Public Property StartKey() As FallingBlocksKeys
        Get
            Return _startkey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _startkey = Value
        End Set
    End Property
    <Category("FallingBlocks Keys"), Description("Keyboard key to end game")> _
    Public Property EndKey() As FallingBlocksKeys
        Get
            Return _endkey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _endkey = Value
        End Set
    End Property
    <Category("FallingBlocks Keys"), Description("Keyboard key to toggle pausing game")> _
    Public Property PauseKey() As FallingBlocksKeys
        Get
            Return _pausekey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _pausekey = Value
        End Set
    End Property

    ''' <summary>
    ''' Keyboard key to move piece to left
    ''' </summary>
    <Category("FallingBlocks Keys"), Description("Keyboard key to move piece to left")> _
    Public Property LeftKey() As FallingBlocksKeys
        Get
            Return _leftkey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _leftkey = Value
        End Set
    End Property
    ''' <summary>
    ''' Keyboard key to move piece to right
    ''' </summary>
    <Category("FallingBlocks Keys"), Description("Keyboard key to move piece to right")> _
    Public Property RightKey() As FallingBlocksKeys
        Get
            Return _rightkey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _rightkey = Value
        End Set
    End Property
    ''' <summary>
    ''' Keyboard key to rotate piece
    ''' </summary>
    <Category("FallingBlocks Keys"), Description("Keyboard key to rotate piece")> _
    Public Property RotateKey() As FallingBlocksKeys
        Get
            Return _rotatekey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _rotatekey = Value
        End Set
    End Property
    ''' <summary>
    ''' Keyboard key to move piece down fast
    ''' </summary>
    <Category("FallingBlocks Keys"), Description("Keyboard key to move piece down fast")> _
    Public Property DownKey() As FallingBlocksKeys
        Get
            Return _downkey
        End Get
        Set(ByVal Value As FallingBlocksKeys)
            _downkey = Value
        End Set
    End Property
    <Category("FallingBlocks"), Description("Row removal animation")> _
    Public Property RowRemovalAnimation() As RowRemovalAnimationType
        Get
            Return _rowremovalanimation
        End Get
        Set(ByVal Value As RowRemovalAnimationType)
            _rowremovalanimation = Value
        End Set
    End Property
    <Category("FallingBlocks"), Description("Sound On")> _
    Public Property SoundOn() As Boolean
        Get
            Return _playsound
        End Get
        Set(ByVal Value As Boolean)
            _playsound = Value
        End Set
    End Property
    <Category("FallingBlocks"), Description("Use smooth animation")> _
    Public Property SmoothAnimation() As Boolean
        Get
            Return _smoothanimation
        End Get
        Set(ByVal value As Boolean)
            _smoothanimation = value
        End Set
    End Property
    <Category("FallingBlocks"), Description("Shape of cell")> _
    Public Property CellShape() As CellShapeType
        Get
            Return _cellshape
        End Get
        Set(ByVal Value As CellShapeType)
            _cellshape = Value
            ' The preview control and every shape child take on the new cell shape, so all pieces
            ' are drawn alike.
            If Not _previewcontrol Is Nothing Then
                _previewcontrol._blockshape = _cellshape
                _previewcontrol.Refresh()
            End If
            Dim v As Object
            For Each v In Controls
                If v.GetType.Equals(GetType(FallingBlocksShape)) Then
                    DirectCast(v, FallingBlocksShape)._blockshape = _cellshape
                    DirectCast(v, FallingBlocksShape).Refresh()
                End If
            Next

            ' The landed cells are redrawn only when a board is on show; before the first game,
            ' the next DrawBoard picks up the change.
            If _gameactive = True OrElse _gameover = True OrElse _gamepaused = True Then
                DrawBoard()
            End If
        End Set
    End Property
    <Category("FallingBlocks"), Description("Create obstacles on the board?")> _
    Public Property ToCreateObstacles() As Boolean
        Get
            Return _tocreateobstacles
        End Get
        Set(ByVal Value As Boolean)
            ' Resetting the count means the next initBoard after creation places one obstacle
            ' piece.
            _tocreateobstacles = Value
            _obstaclenum = 1
        End Set
    End Property
    <Category("FallingBlocks"), Description("Show Grid Lines?")> _
    Public Property GridLines() As Boolean
        Get
            Return _showgrid
        End Get
        Set(ByVal Value As Boolean)
            _showgrid = Value
            ' Redraws only during an active game. Otherwise the next DrawBoard shows the change.
            If _created = True AndAlso _gameactive = True Then
                DrawBoard()
            End If
        End Set
    End Property
    <Category("FallingBlocks"), Description("Back Color of Board")> _
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            ' Replaces any background picture with a plain fill at the board's pixel size. All
            ' three backdrop copies become the same fill, and the grid is not reset.
            MyBase.BackgroundImage = New Bitmap(_size.Width * _blocksize, _size.Height * _blocksize, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Graphics.FromImage(MyBase.BackgroundImage).FillRectangle(New SolidBrush(BackColor), 0, 0, _size.Width * _blocksize, _size.Height * _blocksize)
            _baseimage = DirectCast(MyBase.BackgroundImage.Clone, Image)
            _unscaledbase = DirectCast(_baseimage.Clone, Image)
            _cleanbase = DirectCast(_baseimage.Clone, Image)
        End Set
    End Property

    <Category("FallingBlocks"), Description("To assign a FallingBlocks Shape for preview")> _
    Public Property PreviewFallingBlocksShape() As FallingBlocksShape
        Get
            Return _previewcontrol
        End Get
        Set(ByVal Value As FallingBlocksShape)
            _previewcontrol = Value
            If Not _previewcontrol Is Nothing Then
                _previewcontrol._blockshape = _cellshape
                _previewcontrol.Refresh()
            End If
        End Set
    End Property
    <Category("FallingBlocks"), Description("Background Image")> _
    Public Overrides Property BackgroundImage() As Image
        Get
            Return MyBase.BackgroundImage
        End Get
        Set(ByVal Value As Image)
            If Not Value Is Nothing Then
                ' The untouched original is kept for later rescaling. ResizeImage reads its source
                ' from _baseimage, so _baseimage must hold the raw picture before that call.
                _unscaledbase = DirectCast(Value.Clone, Image)
                _baseimage = DirectCast(Value.Clone, Image)
                _baseimage = ResizeImage()
                _cleanbase = DirectCast(_baseimage.Clone, Image)
                MyBase.BackgroundImage = DirectCast(_baseimage.Clone, Image)
            Else
                ' With no picture given, the backdrop becomes a plain BackColor fill, built the
                ' same way as in the BackColor setter.
                MyBase.BackgroundImage = New Bitmap(_size.Width * _blocksize, _size.Height * _blocksize, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Graphics.FromImage(MyBase.BackgroundImage).FillRectangle(New SolidBrush(BackColor), 0, 0, _size.Width * _blocksize, _size.Height * _blocksize)
                _baseimage = DirectCast(MyBase.BackgroundImage.Clone, Image)
                _unscaledbase = DirectCast(_baseimage.Clone, Image)
                _cleanbase = DirectCast(_baseimage.Clone, Image)
            End If
            ' This also clears the grid, and after creation rescales again from _unscaledbase.
            initBoard()
        End Set
    End Property
    <Category("FallingBlocks"), Description("Text Color(ms)")> _
    Public Property FallingBlocksTextColor() As Color
        Get
            Return _textcolor
        End Get
        Set(ByVal Value As Color)
            _textcolor = Value
        End Set
    End Property
    <Category("FallingBlocks"), Description("FallingBlocks Drop Delay(ms)")> _
    Public Property FallingBlocksDelay() As Integer
        Get
            Return _delay
        End Get
        Set(ByVal Value As Integer)

            _delay = Value

            ' Example: 50 becomes 100 and 1500 becomes 1000.
            If Value <= 100 Then
                _delay = 100
            ElseIf Value >= 1000 Then
                _delay = 1000
            End If

            If _smoothanimation Then
                timer1.Interval = 1

            Else

                ' The first drop waits 1.5 times the delay; for a delay of 800, that is 1200 ms.
                ' Each timer1 tick then resets the interval to two thirds of the delay, which is
                ' 533 ms.
                timer1.Interval = (_delay * 3) \ 2
            End If

            Dim iTimer2Interval As Integer = 1
            ' Example: a delay of 800 gives (800\200)*10 = 40 ms per pixel. Any delay from 100 to
            ' 199 gives 0, which the next line raises to 1.
            iTimer2Interval = (_delay \ 200) * 10
            If iTimer2Interval <= 0 Then iTimer2Interval = 1
            timer2.Interval = iTimer2Interval

        End Set
    End Property
    <Category("FallingBlocks"), Description("FallingBlocks Rows")> _
    Public Property FallingBlocksRows() As Integer
        Get
            Return _rows
        End Get
        Set(ByVal Value As Integer)
            ' Values under 5 become 10, not 5. Example: 3 gives 10 rows and 40 gives 30. initBoard
            ' then resets the grid and the control size.
            If Value < 5 Then
                _rows = 10
            ElseIf Value > 30 Then
                _rows = 30
            Else
                _rows = Value
            End If
            _size.Height = _rows
            initBoard()
        End Set
    End Property
    <Category("FallingBlocks"), Description("FallingBlocks Columns")> _
    Public Property FallingBlocksColumns() As Integer
        Get
            Return _cols
        End Get
        Set(ByVal Value As Integer)
            ' Clamped the same way as the rows: under 5 becomes 10, over 30 becomes 30.
            If Value < 5 Then
                _cols = 10
            ElseIf Value > 30 Then
                _cols = 30
            Else
                _cols = Value
            End If

            _size.Width = _cols
            initBoard()
        End Set
    End Property
    <Category("FallingBlocks"), Description("FallingBlocks Block Size")> _
    Public Property FallingBlocksBlockSize() As Integer
        Get
            Return _blocksize
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 15..40 pixels and passed on to the preview and the shape children.
            ' initBoard then resizes the control and rescales the backdrop.
            If Value < 15 Then
                _blocksize = 15
            ElseIf Value > 40 Then
                _blocksize = 40
            Else
                _blocksize = Value
            End If
            If Not _previewcontrol Is Nothing Then
                _previewcontrol.BlockSize = _blocksize
                _previewcontrol.Refresh()
            End If
            Dim v As Object
            For Each v In Controls
                If v.GetType.Equals(GetType(FallingBlocksShape)) Then
                    DirectCast(v, FallingBlocksShape).BlockSize = _blocksize
                    DirectCast(v, FallingBlocksShape).Refresh()
                End If
            Next
            initBoard()
        End Set
    End Property
    Public Sub New()
        ' The default board is 10 columns by 20 rows of 25-pixel cells.
        Me.New(New Size(10, 20), 25)
    End Sub
    ''' <summary>
    ''' Double buffering and user painting are turned on. The initBoard call here runs before
    ''' _created is set, so it only builds the grid and sets Size.
    ''' </summary>
    Public Sub New(ByVal size As Size, ByVal blocksize As Integer)
        'To prevent flicker
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer _
                Or ControlStyles.SupportsTransparentBackColor, True)
        InitializeComponent()
        _size = size
        _blocksize = blocksize
        _rows = _size.Height
        _cols = _size.Width
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        initBoard()
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        ' This runs for every shape child, including _ts each time a piece is launched or rotated.
        ' Each one takes the board's cell shape and block size.
        If e.Control.GetType.Equals(GetType(FallingBlocksShape)) Then
            DirectCast(e.Control, FallingBlocksShape)._blockshape = _cellshape
            DirectCast(e.Control, FallingBlocksShape).BlockSize = _blocksize
            DirectCast(e.Control, FallingBlocksShape).Refresh()
        End If
        MyBase.OnControlAdded(e)
    End Sub
    Protected Overrides Sub OnCreateControl()
        ' Shapes placed on the board beforehand are collected as the templates NewShape picks
        ' from.
        Dim _enum As IEnumerator = Controls.GetEnumerator
        arrShape.Clear()

        While _enum.MoveNext
            If _enum.Current.GetType.Equals(GetType(FallingBlocksShape)) Then
                arrShape.Add(_enum.Current)
            End If
        End While
        ' With no backdrop set yet, a plain BackColor bitmap at the board's pixel size is made and
        ' copied into all three image fields.
        If _baseimage Is Nothing Then
            _baseimage = New Bitmap(_size.Width * _blocksize, _size.Height * _blocksize, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Graphics.FromImage(_baseimage).FillRectangle(New SolidBrush(BackColor), 0, 0, _size.Width * _blocksize, _size.Height * _blocksize)
            MyBase.BackgroundImage = DirectCast(_baseimage.Clone, Image)
            _unscaledbase = DirectCast(_baseimage.Clone, Image)
            _cleanbase = DirectCast(_baseimage.Clone, Image)
        End If
        ' Must be set before initBoard, so that the full initialisation runs: obstacles, rescaling
        ' and the first preview.
        _created = True
        MyBase.OnCreateControl()
        initBoard()

    End Sub
    Public Sub FallingBlocksSetFocus()
        ' Keyboard play is handled through textBox1's key events. StartGame and initBoard focus it
        ' as well.
        textBox1.Focus()
    End Sub
    Private Function GetSoundPlayer(ByVal animationtype As AnimationType) As MciPlayer

        ' Returns the first player registered for the type. It returns Nothing before the first
        ' StartGame, or when that sound's file was missing.
        For Each sp As FallingBlocksSoundPlayer In _sndplayers
            If sp.Animationtype = animationtype Then
                Return sp.Player
            End If
        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' Starts the game
    ''' </summary>
    Public Sub StartGame()
        'load sounds if first run.
        If _firstrun Then
            ' Sound files are looked up by fixed names in the application folder. When a file is
            ' absent, Exit Select skips creating its player, but the entry is still added with
            ' Player = Nothing.
            Dim soundfolder As String = Application.StartupPath
            Dim _animations As AnimationType() = DirectCast([Enum].GetValues(GetType(AnimationType)), AnimationType())
            For i As Integer = 0 To _animations.Length - 1
                Dim sp As New FallingBlocksSoundPlayer
                Select Case _animations(i)
                    Case AnimationType.Blink
                        sp.Animationtype = AnimationType.Blink
                        If Not IO.File.Exists(soundfolder + "\Blink.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Blink.mp3", "Blink")

                    Case AnimationType.Explode
                        sp.Animationtype = AnimationType.Explode
                        If Not IO.File.Exists(soundfolder + "\Explode.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Explode.mp3", "Explode")

                    Case AnimationType.FadeOut
                        sp.Animationtype = AnimationType.FadeOut
                        If Not IO.File.Exists(soundfolder + "\FadeOut.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\FadeOut.mp3", "FadeOut")

                    Case AnimationType.SinkIn
                        sp.Animationtype = AnimationType.SinkIn
                        If Not IO.File.Exists(soundfolder + "\SinkIn.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\SinkIn.mp3", "SinkIn")

                    Case AnimationType.SlideOff
                        sp.Animationtype = AnimationType.SlideOff
                        If Not IO.File.Exists(soundfolder + "\SlideOff.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\SlideOff.mp3", "SlideOff")

                    Case AnimationType.SuckIn
                        sp.Animationtype = AnimationType.SuckIn
                        If Not IO.File.Exists(soundfolder + "\SuckIn.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\SuckIn.mp3", "SuckIn")

                    Case AnimationType.Left
                        sp.Animationtype = AnimationType.Left
                        If Not IO.File.Exists(soundfolder + "\Left.wav") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Left.wav", "Left")

                    Case AnimationType.Right
                        sp.Animationtype = AnimationType.Right
                        If Not IO.File.Exists(soundfolder + "\Right.wav") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Right.wav", "Right")

                    Case AnimationType.Rotate
                        sp.Animationtype = AnimationType.Rotate
                        If Not IO.File.Exists(soundfolder + "\Rotate.wav") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Rotate.wav", "Rotate")

                    Case AnimationType.FastDown
                        sp.Animationtype = AnimationType.FastDown
                        If Not IO.File.Exists(soundfolder + "\FastDown.wav") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\FastDown.wav", "FastDown")

                    Case AnimationType.EndGame
                        sp.Animationtype = AnimationType.EndGame
                        If Not IO.File.Exists(soundfolder + "\EndGame.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\EndGame.mp3", "EndGame")

                    Case AnimationType.Pause
                        sp.Animationtype = AnimationType.Pause
                        If Not IO.File.Exists(soundfolder + "\Pause.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Pause.mp3", "Pause")

                    Case AnimationType.[Error]
                        sp.Animationtype = AnimationType.Error
                        If Not IO.File.Exists(soundfolder + "\Error.mp3") Then Exit Select
                        sp.Player = New MciPlayer(soundfolder + "\Error.mp3", "Error")
                End Select
                _sndplayers.Add(sp)
            Next i
        End If

        ' On a restart with blocks left over, _gameover is cleared first so the redraw shows no
        ' Game Over text. Every cell then fades out, and the UI thread waits one second.
        If _firstrun = False AndAlso GetNumCellsFilled(-1) > 0 Then
            _gameover = False
            DrawBoard()
            Refresh()
            FadeOff(-1)
            Thread.Sleep(1000)
        End If
        _firstrun = False

        textBox1.Focus()
        ' initBoard clears the grid and may place obstacles, so the score is reset only after it.
        initBoard()
        _score = 0

        If Not _preview Is Nothing Then
            ' The piece already shown as the preview becomes the first falling piece, so the
            ' player gets what was shown.
            _ts = _preview
        Else
            _ts = NewShape()
        End If
        _preview = GetNextPreviewShape()
        'preview piece in preview control

        If Not _previewcontrol Is Nothing Then
            _previewcontrol.Visible = True
            _previewcontrol.ShapeType = _preview.ShapeType
            _previewcontrol.FallingBlocksColor = _preview.FallingBlocksColor
            _previewcontrol.Refresh()
        End If
        '*************************************************************
        _gameactive = True
        _gameover = False
        _gamepaused = False
        ' Adding _ts makes OnControlAdded give it the board's cell shape and block size.
        Controls.Add(_ts)
        DrawBoard()
        _ts.DrawShape(_blocksize)
        Refresh()
        ' Only timer1 starts here. In smooth mode, timer1 turns timer2 on itself.
        timer1.Enabled = True

    End Sub
    ''' <summary>
    ''' Ends the game
    ''' </summary>
    Public Sub EndGame()
        ' Both timers stop first, so no tick moves the piece while the game closes.
        timer1.Enabled = False
        timer2.Enabled = False
        _gameover = True
        _gameactive = False
        _gamepaused = False
        ' DrawBoard runs while _ts is still a child, so it draws the piece under the Game Over
        ' text. The piece is then written into the cells and removed.
        DrawBoard()
        If Not _ts Is Nothing AndAlso Controls.Contains(_ts) Then
            PasteShape(_ts)
            Controls.Remove(_ts)
        End If
        ' Plays the end sound, resets the obstacle count and raises GameOver.
        _OnGameOver(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Toggles pausing game
    ''' </summary>
    Public Sub TogglePauseGame()
        ' The pause sound plays even when no game is active. The pause state itself changes only
        ' during a game.
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Pause)
            If Not player Is Nothing Then player.PlayFromStart()
        End If

        If _gameactive = False Then Return

        _gamepaused = Not _gamepaused
        ' In smooth mode either timer may hold the turn, so both stop. On resume timer1 takes
        ' it back on a whole cell and timer2 between cells.
        If _smoothanimation Then
            ' Example with 25-pixel cells: if Top is 50, the piece is on a cell boundary and
            ' timer1 resumes; if Top is 53, timer2 resumes.
            timer1.Enabled = Not _gamepaused AndAlso _ts.Top Mod _blocksize = 0
            timer2.Enabled = Not _gamepaused AndAlso Not timer1.Enabled
        Else
            timer1.Enabled = Not _gamepaused
        End If
        DrawBoard()

    End Sub

    Public Sub FallingBlocksMoveLeft()
        If _gameactive = False OrElse _gamepaused = True Then Return
        If _ts Is Nothing OrElse Controls.Contains(_ts) = False Then Return

        ' The piece is erased, its Left is taken from the checked clone, and it is redrawn. A
        ' blocked move returns the piece itself, so Left stays the same.
        _ts.EraseShape(_blocksize)
        _ts.Left = MoveLeft(_ts).Left
        _ts.DrawShape(_blocksize)
    End Sub
    Public Sub FallingBlocksMoveRight()

        If _gameactive = False OrElse _gamepaused Then Return
        If _ts Is Nothing OrElse Controls.Contains(_ts) = False Then Return
        _ts.EraseShape(_blocksize)
        _ts.Left = MoveRight(_ts).Left
        _ts.DrawShape(_blocksize)
    End Sub
    Public Sub FallingBlocksLandDown()

        If _gameactive = False OrElse _gamepaused Then Return

        ' The fast-drop sound plays before the check that a piece is actually falling.
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.FastDown)
            If Not player Is Nothing Then player.PlayFromStart()
        End If

        If _ts Is Nothing OrElse Controls.Contains(_ts) = False Then Return
        ' Both timers stop so no tick moves the piece during the jump. timer1 is then restarted at
        ' two thirds of the delay, and its next tick finds the piece resting and writes it into
        ' the grid.
        timer1.Enabled = False
        timer2.Enabled = False
        _ts.EraseShape(_blocksize)
        _ts.Top = LandShape(_ts).Top
        _ts.DrawShape(_blocksize)
        timer1.Interval = (_delay * 2) \ 3
        timer1.Enabled = True
    End Sub
    Public Sub FallingBlocksRotate()

        If _gameactive = False OrElse _gamepaused Then Return

        If _ts Is Nothing OrElse Controls.Contains(_ts) = False Then Return
        _ts.EraseShape(_blocksize)
        ' Rotate returns a new control, or the same one when turning is blocked. Either way, the
        ' old child is removed and the result is added, so _ts always names the child on the
        ' board.
        Dim _tmp As FallingBlocksShape = Rotate(_ts)
        Controls.Remove(_ts)
        _ts = _tmp
        Controls.Add(_ts)
        _ts.DrawShape(_blocksize)

    End Sub

    Friend ReadOnly Property StoredImage() As Image
        Get
            ' Gives out a copy, because DrawBoard disposes and replaces _baseimage on every
            ' redraw.
            Return DirectCast(_baseimage.Clone, Image)
        End Get
    End Property

    ''' <summary>
    ''' Game Over Event Handler
    ''' </summary>
    <Category("FallingBlocksEvent"), Description("Game Over Event Handler")> _
    Public Custom Event GameOver As EventHandler
        AddHandler(ByVal value As EventHandler)
            ' Handlers are stored in one combined delegate. Raising the event with no handlers
            ' does nothing.
            onGameOver = DirectCast([Delegate].Combine(onGameOver, value), EventHandler)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            onGameOver = DirectCast([Delegate].Remove(onGameOver, value), EventHandler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            If onGameOver IsNot Nothing Then onGameOver(sender, e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Called with Nothing arguments. The event is raised with Me as sender and the given e, which
    ''' is Nothing on both call sites.
    ''' </summary>
    Protected Overridable Sub _OnGameOver(ByVal sender As Object, ByVal e As EventArgs)
        Dim player As MciPlayer
        If SoundOn Then
            player = GetSoundPlayer(AnimationType.EndGame)
            If Not player Is Nothing Then player.PlayFromStart()
        End If

        _obstaclenum = 1
        RaiseEvent GameOver(Me, e)
    End Sub

    ''' <summary>
    ''' Counts occupied cells (Avail = False). A row of -1 counts every row.
    ''' </summary>
    Private Function GetNumCellsFilled(ByVal rowno As Integer) As Integer
        Dim num As Integer = 0

        For y As Integer = 0 To _size.Height - 1
            For x As Integer = 0 To _size.Width - 1
                If _cells(x, y).Avail = False Then
                    ' Occupied cells outside the requested row are skipped. With -1, no row is
                    ' skipped.
                    If rowno <> -1 AndAlso rowno <> y Then Continue For
                    num += 1
                End If
            Next
        Next
        Return num
    End Function

    Private Function NumObstaclesCellsLeft() As Integer
        Dim num As Integer = 0
        For y As Integer = 0 To _size.Height - 1
            For x As Integer = 0 To _size.Width - 1
                ' Obstacle cells are recognised only by their White colour, set in
                ' CreateObstacles. Any occupied white cell counts as one.
                If _cells(x, y).Avail = False AndAlso _cells(x, y).CellColor = Color.White Then
                    num += 1
                End If
            Next
        Next
        Return num
    End Function

    Private Sub CreateObstacles()
        Dim numTypes As Integer = 0
        Dim blocktype As Integer = 0
        ' Each call makes its own Random. random.Next(1000) Mod count picks an index within range.
        Dim random As New Random
        Dim noofobstacles As Integer = _obstaclenum
        Dim _types As FallingBlocksShapeType() = DirectCast([Enum].GetValues(GetType(FallingBlocksShapeType)), FallingBlocksShapeType())
        Dim ts As FallingBlocksShape = Nothing
        For count As Integer = 0 To noofobstacles - 1
            Dim x As Integer
            Dim y As Integer

            numTypes = _types.GetLength(0)
            blocktype = random.Next(1000) Mod numTypes


            ' The shape is built at the board's block size. Its type is chosen from every
            ' FallingBlocksShapeType value, not from the templates.
            ts = FallingBlocksShape.CreateShape(_types(blocktype), _blocksize, CellShape)
            ' Obstacle positions: columns 1..Width-4 and rows 8..Height-4. With 20 rows, y =
            ' random Mod 9 + 8, which gives 8..16. With 11 rows or fewer, the row is Height-4.
            x = random.Next(1000) Mod (_size.Width - 4) + 1
            y = random.Next(1000) Mod Math.Max(_size.Height - 7 - 4, 1) + Math.Min(1 + 7, _size.Height - 4)
            ' The white colour marks these cells as obstacles for NumObstaclesCellsLeft and for
            ' the bonus in CheckLines.
            ts._color = Color.White
            ts._fillcolor = Color.FromArgb(200, 200, 200, 200)
            ts.Location = New Point(_blocksize * x, _blocksize * y)
            ts.Size = New Size(ts.FallingBlocksShapeSize.Width * _blocksize, ts.FallingBlocksShapeSize.Height * _blocksize)
            ' Obstacles go straight into the cells and are never child controls. A later piece in
            ' the same loop overwrites any cells it shares with an earlier one.
            PasteShape(ts)

        Next

    End Sub
    Private Sub initBoard()
        'init board
        _cells = New Cell(_size.Width - 1, _size.Height - 1) {}
        For x As Integer = 0 To _size.Width - 1
            For y As Integer = 0 To _size.Height - 1
                _cells(x, y) = New Cell(New Point(x, y), Color.Black)
            Next
        Next
        ' The extra pixel makes room for the right and bottom edge of the last cell's outline. The
        ' Resize handler forces the same size.
        Size = New Size(_size.Width * _blocksize + 1, _size.Height * _blocksize + 1)
        If _created AndAlso _tocreateobstacles Then
            CreateObstacles()
        End If


        If _created AndAlso Not _baseimage Is Nothing AndAlso Not _unscaledbase Is Nothing Then

            ' The backdrop is always rescaled from the original rather than from the last scaled
            ' copy, so repeated size changes do not degrade it.
            _baseimage = DirectCast(_unscaledbase.Clone, Image)
            _baseimage = ResizeImage()
            _cleanbase = DirectCast(_baseimage.Clone, Image)
            MyBase.BackgroundImage = DirectCast(_baseimage.Clone, Image)


        End If

        If _created Then

            ' After the first load, the preview piece is rebuilt from whatever the preview control
            ' shows, keeping the old horizontal position. Otherwise a random piece is drawn and
            ' shown.
            If Not PreviewFallingBlocksShape Is Nothing AndAlso _justloaded = False Then
                Dim _xPreview As Integer = 0

                If Not _preview Is Nothing Then _xPreview = _preview.Left
                _preview = FallingBlocksShape.CreateShape(_previewcontrol.ShapeType, _preview.BlockSize, CellShape)
                _preview.FallingBlocksColor = _previewcontrol.FallingBlocksColor
                _preview.Left = _xPreview
            Else
                _preview = GetNextPreviewShape()
                If Not _previewcontrol Is Nothing Then
                    _previewcontrol.ShapeType = _preview.ShapeType
                    _previewcontrol.FallingBlocksColor = _preview.FallingBlocksColor
                    _previewcontrol.Refresh()
                End If

            End If
            _justloaded = False
            textBox1.Focus()

        End If
    End Sub
    'draw gridlines
    Private Sub DrawGridLines(ByVal g1 As Graphics, ByVal width As Integer, ByVal height As Integer, ByVal intervalx As Integer, ByVal intervaly As Integer)
        If _showgrid = False Then Return
        ' Pattern {1,2,1,2}: dashes one pen-width long with two-width gaps. The pen is 1 pixel
        ' wide.
        Dim intervals As Single() = New Single(3) {1, 2, 1, 2}
        Dim pen As New Pen(Color.Gray, 1)
        pen.DashPattern = intervals
        Dim x As Integer = 0
        ' Lines start at 0 and step by one cell. Example: 250 pixels and 25-pixel cells draw x =
        ' 0, 25, …, 225, and the right edge is left to the border.
        While x < width
            g1.DrawLine(pen, x, 0, x, height)
            x += intervalx
        End While
        Dim y As Integer = 0
        While y < height
            g1.DrawLine(pen, 0, y, width, y)
            y += intervaly
        End While
        pen.Dispose()
    End Sub
    ''' <summary>
    ''' Checks if player has lost the game
    ''' </summary>
    Private Function CheckGameOver(ByVal ts As FallingBlocksShape) As Boolean
        ' The game is lost when the current piece cannot stand where it is. This happens after
        ' LaunchNextPiece finds the spawn cells taken and writes the piece into them.
        If IsValidPosition(ts) = True Then
            Return False
        End If
        Return True
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Moves the shape to the left
    ''' </summary>
    ''' <param name="ts">The shape to move</param>
    Private Function MoveLeft(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' The move is tried on a clone, so the live control never reaches a blocked spot. The
        ' sound plays only when the move succeeds.
        Dim _shape As FallingBlocksShape = ts.Clone
        _shape.Left -= _blocksize
        If IsValidPosition(_shape) = False Then Return ts
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Left)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        Return _shape

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Moves the shape to the right
    ''' </summary>
    ''' <param name="ts">The shape to move</param>
    Private Function MoveRight(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' Same as MoveLeft, one cell to the right.
        Dim _shape As FallingBlocksShape = ts.Clone
        _shape.Left += _blocksize
        If IsValidPosition(_shape) = False Then Return ts
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Right)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        Return _shape
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Turns the shape a quarter clockwise around its pivot, whose cell stays where it is
    ''' </summary>
    ''' <param name="ts">The shape to turn</param>
    Private Function Rotate(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' Pieces without a pivot never turn.
        If ts.FallingBlocksPivot = FallingBlocksShape.NoPivot Then Return ts
        ' Clone shares the points array, so the turned points go into a new one.
        Dim _shape As FallingBlocksShape = ts.Clone
        Dim pv As Point = ts.FallingBlocksPivot
        Dim pts As Point() = New Point(ts.FallingBlocksPoints.Length - 1) {}
        Dim minx As Integer = Integer.MaxValue
        Dim miny As Integer = Integer.MaxValue
        For i As Integer = 0 To pts.Length - 1
            Dim p As Point = ts.FallingBlocksPoints(i)
            ' Maps (x, y) to (pv.X − (y − pv.Y), pv.Y + (x − pv.X)), with y pointing down.
            ' Example: pivot (1,1) sends (2,1) to (1,2), from right of the pivot to below it. It
            ' sends (1,0) to (2,1).
            pts(i) = New Point(pv.X - (p.Y - pv.Y), pv.Y + (p.X - pv.X))
            minx = Math.Min(minx, pts(i).X)
            miny = Math.Min(miny, pts(i).Y)
        Next
        ' The points are shifted to start at 0, and the location moves the other way by the same
        ' number of cells.
        For i As Integer = 0 To pts.Length - 1
            pts(i).Offset(-minx, -miny)
        Next
        _shape.FallingBlocksPoints = pts
        _shape.FallingBlocksPivot = New Point(pv.X - minx, pv.Y - miny)
        ' Example: pivot (1,0) and point (0,0) turn to (1,−1), so miny = −1. Every point moves
        ' down one row, and Top moves up one block, keeping the pivot cell on the same screen
        ' cell.
        _shape.Location = New Point(ts.Left + minx * _blocksize, ts.Top + miny * _blocksize)
        If IsValidPosition(_shape) = False Then Return ts
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Rotate)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        Return _shape
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Moves the shape down by one pixel
    ''' </summary>
    ''' <param name="ts">The shape to move down</param>
    Private Function MoveDownByOne(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' Used for the one-pixel steps of smooth mode. IsValidPosition rounds Top up to the next
        ' cell, so a piece between rows is tested against the lower row it overlaps.
        Dim _shape As FallingBlocksShape = ts.Clone
        _shape.Top += 1
        If IsValidPosition(_shape) = False Then Return ts
        Return _shape
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Moves the shape down if it is possible to do so
    ''' </summary>
    ''' <param name="ts">The FallingBlocksShape to be moved down</param>
    Private Function MoveDown(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' Used in stepped mode. A blocked move returns the original piece, so Top does not change.
        Dim _shape As FallingBlocksShape = ts.Clone
        _shape.Top += _blocksize
        If IsValidPosition(_shape) = False Then Return ts
        Return _shape
    End Function

    Private Function LandShape(ByVal ts As FallingBlocksShape) As FallingBlocksShape
        ' A piece that is not on the board is returned as is.
        If Controls.Contains(ts) = False Then Return ts
        Dim _landshape As FallingBlocksShape = ts.Clone
        While AboutToHitBottom(_landshape) = False

            ' AboutToHitBottom uses the cell row under Top, so the one-pixel loop stops when Top
            ' reaches a whole row that rests on something. That is a multiple of _blocksize,
            ' unless the piece was already resting.
            If _smoothanimation Then
                _landshape.Top += 1
            Else
                _landshape.Top += _blocksize
            End If
        End While
        Return _landshape
    End Function


    ''' <summary>
    ''' Finds the lowest full row
    ''' </summary>
    ''' <returns>
    ''' the index of the row, -1 if no row is full
    ''' </returns>
    Private Function CheckRow() As Integer
        Dim bFull As Boolean
        ' Scans from the bottom row up and returns the first full row. CheckLines calls it again
        ' after each removal until it returns -1.
        Dim y As Integer = _size.Height - 1

        While y >= 0
            'check if row is full
            bFull = True
            For x As Integer = 0 To _size.Width - 1

                If _cells(x, y).Avail Then
                    bFull = False
                    Exit For
                End If

            Next
            'if full, return it...
            If bFull Then
                Return y
            Else
                y -= 1
            End If

        End While
        Return -1
    End Function


    Private Sub RemoveRow(ByVal rowno As Integer)
        ' Each row from rowno up to 1 takes the row above it; the full row is overwritten, and
        ' rows below it stay put. CellPoint is updated because drawing places cells by it.
        ' Example: removing row 5 copies 4 to 5, 3 to 4, and so on up to 0 to 1.
        For y As Integer = rowno To 1 Step -1
            'slide down cells
            For x As Integer = 0 To _size.Width - 1
                _cells(x, y) = _cells(x, y - 1)
                _cells(x, y).CellPoint = New Point(x, y)
            Next
        Next
        'fill up top row
        For x As Integer = 0 To _size.Width - 1
            _cells(x, 0) = New Cell(New Point(x, 0), Color.Black)

        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the piece was resting and has been replaced by the next one.
    ''' </summary>
    Private Function TestRemoveShape(ByVal ts As FallingBlocksShape) As Boolean

        'destroys shape, pastes it on board and, spawn new shape
        If AboutToHitBottom(ts) Then
            ' The piece is written into the cells before its control goes away, so its blocks stay
            ' drawn. CheckLines may then run blocking animations before the next piece launches.
            PasteShape(ts)
            Controls.Remove(ts)
            CheckLines(ts)
            LaunchNextPiece()
            Return True
        End If
        Return False

    End Function

    Private Sub ReDrawArea(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        ' x and y are in pixels; w and h are in cells. Indices outside the board are skipped. In
        ' timer2_Tick, this repaints the landed cells in the piece's footprint after EraseShape.
        Dim _x As Integer = x \ _blocksize
        Dim _y As Integer = y \ _blocksize

        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        For i As Integer = _x To (_x + (w - 1))
            For j As Integer = _y To (_y + (h - 1))
                If i < _size.Width AndAlso i >= 0 Then
                    If j < _size.Height AndAlso j >= 0 Then
                        Dim cell As Cell = _cells(i, j)
                        If cell.Avail = False Then

                            Dim path As New GraphicsPath()
                            ' The cell outline comes from FallingBlocksShape.UpdatePath and is
                            ' filled with a gradient from CellColor at the centre to CellFillColor
                            ' at the edge.
                            FallingBlocksShape.UpdatePath(path, 0, 0, cell.CellPoint.X, cell.CellPoint.Y, _cellshape, _blocksize, _blocksize)
                            Dim brush As New PathGradientBrush(path)
                            brush.CenterColor = cell.CellColor
                            brush.SurroundColors = New Color() {cell.CellFillColor}
                            g.FillPath(brush, path)
                            Dim pen As New Pen(cell.CellFillColor, 1)
                            g.DrawPath(pen, path)
                            pen.Dispose()
                            brush.Dispose()
                            path.Dispose()
                        End If
                    End If
                End If
            Next
        Next
        g.Dispose()
    End Sub

    Private Sub DrawBoard()

        '******************Now draw the blocks pasted on board
        _baseimage.Dispose()
        _baseimage = DirectCast(_cleanbase.Clone, Image)
        Dim g1 As Graphics = Graphics.FromImage(_baseimage)
        ' The grid and score go into _baseimage itself, so animations that copy from it to erase
        ' cells keep the grid and score visible.
        DrawGridLines(g1, _baseimage.Width, _baseimage.Height, _blocksize, _blocksize)
        ' Draw scores
        g1.SmoothingMode = SmoothingMode.AntiAlias
        g1.DrawString("Score:" & _score, _
                           New Font("Arial", 12, FontStyle.Bold), _
                     New SolidBrush(_textcolor), _
                        New Point(5, 5))
        g1.Dispose()
        ' DrawPicture copies the new _baseimage into BackgroundImage. The landed cells are then
        ' painted over it.
        DrawPicture()
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim _enum As IEnumerator = _cells.GetEnumerator
        While _enum.MoveNext
            Dim cell As Cell = DirectCast(_enum.Current, Cell)
            If cell.Avail = False Then

                Dim path As New GraphicsPath()

                FallingBlocksShape.UpdatePath(path, 0, 0, cell.CellPoint.X, cell.CellPoint.Y, _cellshape, _blocksize, _blocksize)
                Dim brush As New PathGradientBrush(path)
                brush.CenterColor = cell.CellColor
                brush.SurroundColors = New Color() {cell.CellFillColor}
                g.FillPath(brush, path)
                Dim pen As New Pen(cell.CellFillColor, 1)
                g.DrawPath(pen, path)
                pen.Dispose()
                brush.Dispose()
                path.Dispose()

            End If
        End While

        ' The pause text is centred on the whole control, and the score is drawn again on top.
        If _gamepaused Then
            Dim strformat As New StringFormat()
            strformat.Alignment = StringAlignment.Center
            strformat.LineAlignment = StringAlignment.Center
            ' The falling piece is redrawn so it stays visible under the pause text.
            If Not _ts Is Nothing AndAlso Controls.Contains(_ts) Then _ts.DrawShape(_blocksize)
            g.DrawString("Game Paused", _
                            New Font("Arial", 14, FontStyle.Bold), _
                                    New SolidBrush(_textcolor), New Rectangle(New Point(0, 0), Size), strformat)
            g.DrawString("Score:" & _score, _
                          New Font("Arial", 12, FontStyle.Bold), _
                    New SolidBrush(_textcolor), _
                       New Point(5, 5))

            g.Dispose()
            Refresh()
        End If
        ' Game Over is handled like the pause overlay. The falling piece, if still a child, is
        ' drawn first.
        If _gameover Then
            If Not _ts Is Nothing AndAlso Controls.Contains(_ts) Then _ts.DrawShape(_blocksize)
            Dim strformat As New StringFormat()
            strformat.Alignment = StringAlignment.Center
            strformat.LineAlignment = StringAlignment.Center

            g.DrawString("Game Over", _
                           New Font("Arial", 14, FontStyle.Bold), _
                                   New SolidBrush(_textcolor), _
                                   New Rectangle(New Point(0, 0), Size), strformat)

            g.DrawString("Score:" & _score, _
                         New Font("Arial", 12, FontStyle.Bold), _
                 New SolidBrush(_textcolor), _
                    New Point(5, 5))
            Refresh()
        End If
        g.Dispose()
    End Sub
    '*********************************************************************************
    '****************Handles creation of new shape and removing prev shape
    '*********************************************************************************
    Private Function GetNextPreviewShape() As FallingBlocksShape
        ' The next piece is drawn at random, the same way as any new piece.
        Return NewShape()
    End Function
    Private Function NewShape() As FallingBlocksShape
        Dim numTypes As Integer = 0
        Dim blocktype As Integer = 0
        Dim x As Integer
        Dim random As New Random

        Dim _shape As FallingBlocksShape
        ' With no template children, a random type is built at a fixed block size of 25. Otherwise
        ' a random template's type, block size and colour are copied.
        If arrShape.Count = 0 Then
            Dim _types As FallingBlocksShapeType() = DirectCast([Enum].GetValues(GetType(FallingBlocksShapeType)), FallingBlocksShapeType())
            numTypes = _types.GetLength(0)
            blocktype = random.Next(1000) Mod numTypes
            _shape = FallingBlocksShape.CreateShape(_types(blocktype), 25, CellShape)

        Else
            numTypes = arrShape.Count
            blocktype = random.Next(1000) Mod numTypes
            Dim tmpshape As FallingBlocksShape = DirectCast(arrShape(blocktype), FallingBlocksShape)
            _shape = FallingBlocksShape.CreateShape(tmpshape.ShapeType, tmpshape.BlockSize, CellShape)
            _shape.FallingBlocksColor = tmpshape.FallingBlocksColor
        End If

        ' Example: 10 columns give x = random Mod 6 + 1, so the piece starts in column 1 to 6 of
        ' the top row.
        x = random.Next(1000) Mod (_size.Width - 4) + 1
        ''START POSITION
        _shape.Location = New Point(_blocksize * x, 0)
        ' The control size is the piece's cell size times the board's block size, whatever block
        ' size the shape was created with.
        _shape.Size = New Size(_shape.FallingBlocksShapeSize.Width * _blocksize, _shape.FallingBlocksShapeSize.Height * _blocksize)
        Return _shape
    End Function
    Private Sub LaunchNextPiece()
        ' Blocks the UI thread for 100 ms before the next piece appears.
        Thread.Sleep(100)
        _ts = _preview
        _preview = GetNextPreviewShape()
        'preview piece in preview control
        If Not PreviewFallingBlocksShape Is Nothing Then
            _previewcontrol.Visible = True
            _previewcontrol.ShapeType = _preview.ShapeType
            _previewcontrol.FallingBlocksColor = _preview.FallingBlocksColor
            _previewcontrol.Refresh()
        End If


        ' If the spawn cells are taken, the piece is written into them and not added.
        ' Controls.Contains(_ts) is then False, and the next timer1 tick finds the position
        ' invalid and ends the game.
        If IsValidPosition(_ts) Then
            Controls.Add(_ts)
            _ts.DrawShape(_blocksize)

        Else

            PasteShape(_ts)

        End If
        ' timer1 restarts in both cases, so the game-over check always runs on the next tick.
        timer1.Enabled = True
    End Sub
    '*********************************************************************************
    ''Start of Helper sub for SinkIn

    Friend Sub GetCellRects(ByRef cells As Cell(), ByRef rects As Rectangle(), ByVal rowno As Integer)
        ' Fills the arrays in row-major order with the occupied cells of one row, or of all rows
        ' for -1. The arrays must be at least GetNumCellsFilled(rowno) long. Rectangles are in
        ' board pixels.
        Dim i As Integer = 0
        Dim rect As Rectangle
        For y As Integer = 0 To _size.Height - 1
            For x As Integer = 0 To _size.Width - 1
                Dim _cell As Cell = _cells(x, y)
                If _cell.Avail = False Then
                    If rowno <> -1 AndAlso rowno <> y Then Continue For
                    rect = New Rectangle(_cell.CellPoint.X * _blocksize, _cell.CellPoint.Y * _blocksize, _blocksize, _blocksize)
                    rects(i) = rect
                    cells(i) = _cell
                    i += 1
                End If
            Next
        Next
    End Sub

    'Paints an area of the img (sized img) on g (sized g) at location (0,  rowno*_blocksize)

    Friend Sub PaintRowImage(ByVal g As Graphics, ByVal img As Image, ByVal rowno As Integer)
        ' Copies one full-width strip of img to the same place on g. Rows outside the board are
        ' ignored, which lets Explode pass the rows just beyond the edges.
        If rowno >= _rows OrElse rowno < 0 Then Return
        g.DrawImage(img, New Rectangle(New Point(0, rowno * _blocksize), _
                New Size(_size.Width * _blocksize, _blocksize)), _
                New Rectangle(New Point(0, rowno * _blocksize), _
                New Size(_size.Width * _blocksize, _blocksize)), GraphicsUnit.Pixel)

    End Sub

    'Paints the matching areas of the base image in the given rectangles
    Friend Sub PaintRectangles(ByVal g As Graphics, ByVal img As Image, ByVal rects As Rectangle(), ByVal n As Integer)
        ' Copies each rectangle from _baseimage, which puts the empty backdrop back under the
        ' cells.
        For i As Integer = 0 To n - 1
            g.DrawImage(_baseimage, rects(i), rects(i), GraphicsUnit.Pixel)
        Next i

    End Sub
    'To paint the name shaped cells on g at offset location sx, sy. The function assumes
    'and requires that g's height is  atleast bigger than _size.Height*_blocksize by sy,
    'and width>=_size.Width*_blocksize by sx.
    Friend Sub PaintCells(ByVal g As Graphics, ByVal sx As Integer, ByVal sy As Integer, ByVal cells As Cell(), _
             ByVal n As Integer, ByVal alpha As Integer, ByVal delta As Integer)
        For i As Integer = 0 To n - 1
            Dim path As New GraphicsPath()
            Dim cell As Cell = cells(i)
            ' Keeps the drawn height at least 2 pixels. Example: with 25-pixel cells, delta −24
            ' would give 1, so it becomes −23 and the height becomes 2.
            If _blocksize + delta <= 2 Then delta = 2 - _blocksize
            FallingBlocksShape.UpdatePath(path, sx, sy, cell.CellPoint.X, cell.CellPoint.Y, _cellshape, _blocksize, _blocksize + delta)
            Dim brush As New PathGradientBrush(path)
            ' The alpha is applied to both the centre and edge colours, so the whole cell fades
            ' together.
            brush.CenterColor = Color.FromArgb(alpha, cell.CellColor.R, cell.CellColor.G, cell.CellColor.B)
            brush.SurroundColors = New Color() {Color.FromArgb(alpha, cell.CellFillColor.R, cell.CellFillColor.G, cell.CellFillColor.B)}
            g.FillPath(brush, path)
            Dim pen As New Pen(Color.FromArgb(alpha, cell.CellFillColor.R, cell.CellFillColor.G, cell.CellFillColor.B), 1)
            g.DrawPath(pen, path)
            pen.Dispose()
            brush.Dispose()
            path.Dispose()

        Next
    End Sub

    ''End
    Private Sub SinkIn(ByVal rowno As Integer, ByVal speed As Integer)
        ' The arrays are sized from GetNumCellsFilled with the same row filter that GetCellRects
        ' uses, so both see the same number of occupied cells. A row with no cells returns
        ' early.
        Dim n As Integer = GetNumCellsFilled(rowno)
        If n <= 0 Then Return

        ' A snapshot taken before any frame. It is used to repaint the row below, covering the
        ' part of the sinking cells that has passed into it.
        Dim img As Image = DirectCast(BackgroundImage.Clone, Image)
        Dim rects As Rectangle() = New Rectangle(n - 1) {}
        Dim cells As Cell() = New Cell(n - 1) {}
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        GetCellRects(cells, rects, rowno)
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.SinkIn)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        ' Each frame redraws the row's backdrop, then the cells lowered by y1 pixels. Speed 1 with
        ' 25-pixel cells gives 25 frames about 10 ms apart.
        For y1 As Integer = 0 To _blocksize - 1 Step speed
            PaintRowImage(g, _baseimage, rowno)
            PaintCells(g, 0, y1, cells, n, 255, 0)
            If rowno < _size.Height - 1 Then
                PaintRowImage(g, img, rowno + 1)
            End If
            Refresh()
            Thread.Sleep(10)
        Next y1
        ' The final frame leaves the row empty and the row below as it was.
        PaintRowImage(g, _baseimage, rowno)
        If rowno < _size.Height - 1 Then PaintRowImage(g, img, rowno + 1)
        Refresh()
        g.Dispose()
    End Sub
    Private Sub SlideOff(ByVal rowno As Integer, ByVal speed As Integer)
        Dim n As Integer = GetNumCellsFilled(rowno)
        If n <= 0 Then Return
        Dim rects As Rectangle() = New Rectangle(n - 1) {}
        Dim cells As Cell() = New Cell(n - 1) {}
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.SlideOff)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        GetCellRects(cells, rects, rowno)
        ' Example: 10 columns of 25 pixels with speed 5 give x1 = 0, 5, …, 245, which is 50
        ' frames. Cells past the right edge fall off the bitmap.
        For x1 As Integer = 0 To _size.Width * _blocksize - 1 Step speed
            PaintRowImage(g, _baseimage, rowno)
            PaintCells(g, x1, 0, cells, n, 255, 0)
            Refresh()
            Thread.Sleep(10)
        Next x1

        PaintRowImage(g, _baseimage, rowno)
        Refresh()
        g.Dispose()
    End Sub
    Private Sub Explode(ByVal rowno As Integer)
        Dim n As Integer = GetNumCellsFilled(rowno)
        If n <= 0 Then Return
        Dim rects As Rectangle() = New Rectangle(n - 1) {}
        Dim cells As Cell() = New Cell(n - 1) {}
        ' The snapshot is used to restore the rows above and below, so particles drawn there in
        ' earlier frames are cleared.
        Dim oimg As Image = DirectCast(BackgroundImage.Clone, Image)
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        GetCellRects(cells, rects, rowno)
        ' A particle burst for each cell
        Dim psExpl(n - 1) As ParticlesSystem
        For i As Integer = 0 To n - 1
            ' One particle burst per cell, centred on that cell and coloured with its CellColor.
            psExpl(i) = New PSExplosion(New Vector(rects(i).X + _blocksize \ 2, rects(i).Y + _blocksize \ 2, 100), cells(i).CellColor)
        Next
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Explode)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        ' Twenty frames about 10 ms apart. Each frame erases the cells, restores the neighbouring
        ' rows, and then draws each burst whose Update returned True.
        For k As Integer = 0 To 19
            PaintRectangles(g, _baseimage, rects, n)
            PaintRowImage(g, oimg, rowno - 1)
            PaintRowImage(g, oimg, rowno + 1)
            ' Update and draw each burst
            For i As Integer = 0 To n - 1
                If psExpl(i).Update() Then
                    psExpl(i).Draw(g)
                End If
            Next i
            Refresh()
            Thread.Sleep(10)
        Next k
        g.Dispose()
    End Sub
    Private Sub SuckIn(ByVal rowno As Integer)
        Dim n As Integer = GetNumCellsFilled(rowno)
        If n <= 0 Then Return
        Dim rects As Rectangle() = New Rectangle(n - 1) {}
        Dim cells As Cell() = New Cell(n - 1) {}
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        GetCellRects(cells, rects, rowno)
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.SuckIn)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        ' d runs from 0 to _blocksize − 3, shrinking each cell's drawn height by d pixels.
        ' Example: 25-pixel cells give 23 frames of 20 ms.
        For d As Integer = 0 To _blocksize - 2 - 1
            PaintRectangles(g, _baseimage, rects, n)
            PaintCells(g, 0, 0, cells, n, 255, -1 * d)
            Refresh()
            Thread.Sleep(20)
        Next d
        g.Dispose()
    End Sub
    Private Sub FadeOff(ByVal rowno As Integer)
        Dim n As Integer = GetNumCellsFilled(rowno)
        If n <= 0 Then Return
        Dim rects As Rectangle() = New Rectangle(n - 1) {}
        Dim cells As Cell() = New Cell(n - 1) {}
        GetCellRects(cells, rects, rowno)
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.FadeOut)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        ' Alpha steps from 200 down to 0 by 5, which is 41 frames. StartGame calls this with -1 to
        ' fade every remaining cell at once.
        For alpha As Integer = 200 To 0 Step -5
            PaintRectangles(g, _baseimage, rects, n)
            PaintCells(g, 0, 0, cells, n, alpha, 0)
            Refresh()
            Thread.Sleep(10)
        Next alpha
        g.Dispose()
    End Sub
    Private Sub BlinkRow(ByVal row As Integer)
        If GetNumCellsFilled(row) <= 0 Then Return
        ' The snapshot still shows the cells. Each round shows the empty backdrop, then the
        ' snapshot, three times, and the row ends empty.
        Dim img As Image = DirectCast(BackgroundImage.Clone, Image)
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        If SoundOn Then
            Dim player As MciPlayer = GetSoundPlayer(AnimationType.Blink)
            If Not player Is Nothing Then player.PlayFromStart()
        End If
        For i As Integer = 0 To 2
            PaintRowImage(g, _baseimage, row)
            Refresh()
            Thread.Sleep(100)
            PaintRowImage(g, img, row)
            Refresh()
            Thread.Sleep(100)
        Next i
        PaintRowImage(g, _baseimage, row)
        Refresh()
        g.Dispose()
    End Sub

    Private Sub CheckLines(ByVal ts As FallingBlocksShape)

        Dim animation As RowRemovalAnimationType = _rowremovalanimation
        Dim rno As Integer = CheckRow()

        While rno >= 0
            Select Case animation
                ' A concrete animation other than Random is picked. Continue While goes back round
                ' with the same row, since nothing has been removed yet.
                Case RowRemovalAnimationType.Random
                    Dim _types As RowRemovalAnimationType() = DirectCast([Enum].GetValues(GetType(RowRemovalAnimationType)), RowRemovalAnimationType())
                    Dim numTypes As Integer = _types.Length
                    Dim _random As New Random
                    Dim _pickedanimation = _random.Next(numTypes)
                    While _types(_pickedanimation) = RowRemovalAnimationType.Random
                        _pickedanimation = _random.Next(numTypes)
                    End While
                    animation = _types(_pickedanimation)
                    Continue While

                Case RowRemovalAnimationType.Blink
                    BlinkRow(rno)

                Case RowRemovalAnimationType.FadeOut
                    FadeOff(rno)

                Case RowRemovalAnimationType.SinkIn
                    SinkIn(rno, 1)

                Case RowRemovalAnimationType.SlideOff
                    SlideOff(rno, 5)

                Case RowRemovalAnimationType.SuckIn
                    SuckIn(rno)

                Case RowRemovalAnimationType.Explode
                    Explode(rno)

                Case Else
            End Select

            ' The row is removed only after its animation has finished. The animations read
            ' the row's cells through GetNumCellsFilled and GetCellRects.
            animation = _rowremovalanimation  'reset
            ' Resetting first means Random picks again for each row.
            RemoveRow(rno)
            _score += 1
            ' The board is repainted before the next CheckRow, so the next animation starts from
            ' the shifted rows.
            DrawBoard()

            rno = CheckRow()


        End While


        ' With no white cells left, the bonus is 10 times the current count; for example, count 2
        ' adds 20 and the count becomes 3. initBoard then clears every landed block and places the
        ' larger set of obstacles.
        If _tocreateobstacles AndAlso NumObstaclesCellsLeft() = 0 Then
            _score += (10 * _obstaclenum)
            _obstaclenum += 1
            initBoard()
            DrawBoard()
        End If

    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Checks if shape will hit bottom on the next move
    ''' </summary>
    ''' <param name="ts">FallingBlocksShape to check</param>
    ''' <returns>true if the shape will hit bottom next move
    ''' false otherwise
    ''' </returns>
    Private Function AboutToHitBottom(ByVal ts As FallingBlocksShape) As Boolean


        ''''''''''''''''''''''''''''''
        Dim x As Integer = ts.Location.X \ _blocksize
        ' The location is rounded down to whole cells. Example: Y = 60 with 25-pixel cells gives
        ' row 2.
        Dim y As Integer = ts.Location.Y \ _blocksize

        For Each p As Point In ts.FallingBlocksPoints


            ' True when any block of the piece is on the bottom row or has an occupied cell
            ' directly beneath it.
            If p.Y + y + 1 >= _size.Height Then
                Return True
            End If
            If _cells(p.X + x, p.Y + y + 1).Avail = False Then
                Return True
            End If
        Next

        Return False
    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Pastes the shape ts on the board's cells
    ''' </summary>
    ''' <param name="ts">The shape to paste</param>
    Private Sub PasteShape(ByVal ts As FallingBlocksShape)
        ' Location is rounded down to whole cells. Each block of the piece overwrites its cell's
        ' occupied flag and colours.
        Dim x As Integer = ts.Location.X \ _blocksize
        Dim y As Integer = ts.Location.Y \ _blocksize
        For Each p As Point In ts.FallingBlocksPoints
            _cells(p.X + x, p.Y + y).Avail = False
            _cells(p.X + x, p.Y + y).CellColor = ts.FallingBlocksColor
            _cells(p.X + x, p.Y + y).CellFillColor = ts.FallingBlocksFillColor
        Next
    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Checks if the shape is in a valid position
    ''' </summary>
    ''' <param name="ts">FallingBlocksShape to check for validity</param>
    ''' <returns>
    ''' true if valid,false otherwise
    ''' </returns>
    Private Function IsValidPosition(ByVal ts As FallingBlocksShape) As Boolean
        ' A negative location is refused before the division.
        If ts.Location.X < 0 OrElse ts.Location.Y < 0 Then
            Return False
        End If
        ' The location is rounded up to whole cells. Example: X = 26 with 25-pixel cells gives
        ' column 2, so a piece part way into a column is tested from that column.
        Dim i As Integer = (ts.Location.X + _blocksize - 1) \ _blocksize
        Dim j As Integer = (ts.Location.Y + _blocksize - 1) \ _blocksize
        If i < 0 OrElse j < 0 Then Return False

        For Each p As Point In ts.FallingBlocksPoints
            If p.X + i >= _size.Width Then
                Return False
            End If
            If p.X + i < 0 Then
                Return False
            End If
            If p.Y + j >= _size.Height Then
                Return False
            End If
            If p.Y + j < 0 Then
                Return False
            End If
            ' Any overlap with a landed cell makes the position invalid, as does leaving the
            ' board.
            If _cells(p.X + i, p.Y + j).Avail = False Then
                Return False
            End If
        Next

        Return True
    End Function

#Region "Draw Image"
    ''' <summary>
    ''' Resizes the picture
    ''' </summary>
    Private Function ResizeImage() As Image
        'Figure out the new width and height 
        Dim _maxwidth As Integer = _size.Width * _blocksize
        ' Scales the picture to cover the board without distortion by cropping the middle.
        ' Example: a 400×400 source for a 250×500 board gives _ar = 0.8, so a 200×400 strip from x
        ' = 100 is stretched to 250×500.
        Dim _maxheight As Integer = _size.Height * _blocksize
        Dim _newImage As New Bitmap(_maxwidth, _maxheight)
        Dim _toim As Image = Nothing
        Dim _tow As Integer = _maxwidth
        Dim _toh As Integer = _maxheight
        Dim _g As Graphics = Graphics.FromImage(_newImage)
        Dim _gr As Single = 1.0

        Dim _ar As Single = 1.0
        Dim _wr As Single = 1.0
        Dim _hr As Single = 1.0

        Dim _offxfrom As Integer = 0
        Dim _offyfrom As Integer = 0
        Try

            ' The source is whatever _baseimage holds at the call, which is why both callers first
            ' load the raw picture into it.
            _toim = _baseimage
            _gr = CSng(_toim.Width) / CSng(_toim.Height)
            _wr = CSng(_maxwidth) / CSng(_maxheight)
            ' If the board is relatively wider than the picture, full width is kept and top and
            ' bottom are cropped. Otherwise full height is kept and the sides are cropped.
            If _wr > _gr Then
                _ar = CSng(_toim.Width) / (_maxwidth)
                _toh = CInt(Fix(_ar * (_maxheight)))
                _tow = _toim.Width
                _offyfrom = CInt(Fix((_toim.Height - (_ar * (_maxheight))) / 2))
                _offxfrom = 0
            Else
                _ar = CSng(_toim.Height) / (_maxheight)
                _toh = _toim.Height
                _tow = CInt(Fix(_ar * (_maxwidth)))
                _offxfrom = CInt(Fix((_toim.Width - (_ar * (_maxwidth))) / 2))
                _offyfrom = 0
            End If

        Catch ex As Exception
        End Try

        If _toim IsNot Nothing Then
            _g.DrawImage(_toim, New Rectangle(0, 0, _maxwidth, _maxheight), New Rectangle(_offxfrom, _offyfrom, _tow, _toh), GraphicsUnit.Pixel)
        End If
        If _g IsNot Nothing Then
            _g.Dispose()
        End If

        Return _newImage
    End Function

#End Region

    '****************************************************
    '**********Board Graphics Event Handlers*************
    '****************************************************
    Private Sub DrawPicture()
        ' Clears BackgroundImage to BackColor across the control's size, then copies _baseimage
        ' over it pixel for pixel.
        Dim g As Graphics = Graphics.FromImage(BackgroundImage)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.FillRectangle(New SolidBrush(BackColor), 0, 0, Width, Height)
        If Not _baseimage Is Nothing Then g.DrawImage(_baseimage, New Rectangle(0, 0, _baseimage.Width, _baseimage.Height), New Rectangle(0, 0, _baseimage.Width, _baseimage.Height), GraphicsUnit.Pixel)
        If Not g Is Nothing Then g.Dispose()
    End Sub
    Private Sub textBox1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        ' Start works only while no game is active, and end only while one is.
        If e.KeyCode.ToString().Equals(StartKey.ToString()) AndAlso _gameactive = False Then
            StartGame()
        End If
        If e.KeyCode.ToString().Equals(EndKey.ToString()) AndAlso _gameactive = True Then
            EndGame()
        End If
        ' All other keys, pause included, are ignored unless a piece is falling on the board.
        If Not Controls.Contains(_ts) Then Return


        If e.KeyCode.ToString().Equals(PauseKey.ToString()) Then
            TogglePauseGame()
        End If

        If e.KeyCode.ToString().Equals(LeftKey.ToString()) Then
            FallingBlocksMoveLeft()
        End If

        If e.KeyCode.ToString().Equals(RightKey.ToString()) Then
            FallingBlocksMoveRight()
        End If
        If e.KeyCode.ToString().Equals(DownKey.ToString()) Then
            FallingBlocksLandDown()

        End If
        If e.KeyCode.ToString().Equals(RotateKey.ToString()) Then
            FallingBlocksRotate()
        End If
    End Sub
    '***************************************************************************
    Private Sub FallingBlocksBoard_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' A click starts a game when none is active and ends the current one otherwise.
        If _gameactive = False Then
            StartGame()
        Else
            EndGame()
        End If
    End Sub
    Private Sub FallingBlocksBoard_Resize(ByVal sender As Object, ByVal e As EventArgs)
        ' Any resize snaps back to the grid's pixel size plus the border pixel.
        Size = New Size(_size.Width * _blocksize + 1, _size.Height * _blocksize + 1)
    End Sub

#Region "Timer Routines"

    ''' <summary>
    ''' Timer proc that drops the pieces down, removes pieces and checks for game over
    ''' </summary>
    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' The timer stops at once so that no tick starts while this one runs; row animations
        ' inside can block for some time. It is restarted at the end, or by timer2 in smooth mode.
        timer1.Enabled = False
        If _smoothanimation Then
            timer1.Interval = 1

        Else
            ' From the second tick on, the interval is two thirds of the delay. Example: 800 gives
            ' 533 ms.
            timer1.Interval = (_delay * 2) \ 3
        End If

        If _gameover Then
            timer1.Enabled = False
            timer2.Enabled = False
            Return
        End If
        ' An invalid _ts here means the last spawn found its cells taken.
        If CheckGameOver(_ts) Then
            _gameover = True
            _gameactive = False
            _gamepaused = False
            DrawBoard()
            Refresh()
            _OnGameOver(Nothing, Nothing)
            Return
        End If
        If _smoothanimation Then

            timer2.Enabled = False
            ' In smooth mode this tick only lands a resting piece. timer2 does the pixel-by-pixel
            ' falling and hands back at each cell boundary.
            TestRemoveShape(_ts)
            timer2.Enabled = True
        Else
            If TestRemoveShape(_ts) = False Then

                If Controls.Contains(_ts) Then
                    _ts.EraseShape(_blocksize)
                    ' Not resting, so the piece drops one whole cell.
                    _ts.Top = MoveDown(_ts).Top
                    _ts.DrawShape(_blocksize)


                End If
            End If
            timer1.Enabled = True
        End If
    End Sub

    Private Sub timer2_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Each tick moves the piece one pixel.
        timer2.Enabled = False

        If Controls.Contains(_ts) Then

            If AboutToHitBottom(_ts) = False Then
                _ts.EraseShape(_blocksize)
                ReDrawArea(_ts.Location.X, _ts.Location.Y, _ts.FallingBlocksShapeSize.Width, _ts.FallingBlocksShapeSize.Height)
                _ts.Top = MoveDownByOne(_ts).Top
                _ts.DrawShape(_blocksize)
                ' At a cell boundary, timer1 takes over to check for landing. Example: with
                ' 25-pixel cells, Top 49 to 50 hands back.
                If _ts.Top Mod _blocksize = 0 Then
                    timer1.Enabled = True
                    Return
                End If
                timer2.Enabled = True
            Else
                ' A piece already resting hands straight back to timer1, which writes it into the
                ' grid.
                timer1.Enabled = True
            End If
        End If

    End Sub
#End Region
End Class
