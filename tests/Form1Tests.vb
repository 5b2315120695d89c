''' <summary>
''' The program's jobs: Form1 itself, its board and its options.
''' </summary>
Public Class Form1Tests
    Inherits BoardTest

    <Fact>
    Public Sub Start_TheWindowOpensWithTheBoardThePreviewAndTheOptions()
        ' OpenForm1 shows the real Form1 and runs the message loop once, so its start-up work has
        ' run.
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Assert.Equal("Test FallingBlocks Board and Shape", f.Text)
        Assert.Equal(8, b.FallingBlocksColumns)
        Assert.Equal(21, b.FallingBlocksRows)
        ' The size is 8 * 25 + 1 = 201 by 21 * 25 + 1 = 526, the same cells-times-block-size plus
        ' one that LibraryTests checks.
        Assert.Equal(New Size(201, 526), b.Size)
        ' Before any game starts, the board's background picture is black at this point.
        Assert.Equal(Color.Black.ToArgb(), CType(b.BackgroundImage, Bitmap).GetPixel(110, 310).ToArgb())
        Assert.Same(f.Controls("fallingblocksShapeShape6"), b.PreviewFallingBlocksShape)
        Assert.True(Find(Of GroupBox)(f, "gbRowAnimation").Visible)
    End Sub

    <Fact>
    Public Sub StartGame_AClickStartsIt_APieceFalls_ThePreviewShowsTheNext()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        ' A click on the board, with its handler called directly, starts the game as the S key
        ' does.
        Raise(b, "OnClick", EventArgs.Empty)
        Dim p As FallingBlocksShape = Piece(b)
        Assert.True(b.Controls.Contains(p))
        Assert.True(WaitUntil(Function() p.Top > 0))
        Dim preview As FallingBlocksShape = b.PreviewFallingBlocksShape
        Assert.True(preview.Visible)
        ' The shown preview carries the type of the next piece, which the board keeps in its
        ' _preview field.
        Assert.Equal(CType(Field(b, "_preview"), FallingBlocksShape).ShapeType, preview.ShapeType)
    End Sub

    <Fact>
    Public Sub CellShape_BallRedrawsSettledCellsPiecesAndPreview()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Press(b, Keys.S)
        ' A red settled cell is put by hand into the bottom-left cell, (0, 20), which covers
        ' pixels 0 to 24 across and 500 to 524 down.
        Cells(b)(0, 20).Avail = False
        Cells(b)(0, 20).CellColor = Color.Red
        Cells(b)(0, 20).CellFillColor = Color.Red
        ' The radio button's change reaches the board, its preview and its falling piece. The
        ' board's picture is redrawn at once, since no message loop runs before it is read.
        Find(Of RadioButton)(f, "rbBall").Checked = True
        Assert.Equal(CellShapeType.Circle, b.CellShape)
        Assert.Equal(CellShapeType.Circle, Field(b.PreviewFallingBlocksShape, "_blockshape"))
        Assert.Equal(CellShapeType.Circle, Field(Piece(b), "_blockshape"))
        Dim corner As New Rectangle(1, 501, 2, 2)
        ' As a ball, the cell leaves its corner pixels unpainted while pixels near its middle are
        ' red. As a square, the corner is red again.
        Assert.False(AnyPixel(b, corner, AddressOf IsRed))
        Assert.True(AnyPixel(b, New Rectangle(11, 511, 2, 2), AddressOf IsRed))
        Find(Of RadioButton)(f, "rbSquare").Checked = True
        Assert.True(AnyPixel(b, corner, AddressOf IsRed))
    End Sub

    <Fact>
    Public Sub SmoothAnimation_OnFallsAPixelAtATime_OffACellAtATime()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        ' Form1 starts in smooth mode, where the piece's Top passes through values between whole
        ' cells.
        Assert.True(WaitUntil(Function() p.Top Mod 25 <> 0))
        Find(Of CheckBox)(f, "cbSmoothAnimation").Checked = False
        Assert.False(b.SmoothAnimation)
        ' With smooth mode off, the piece first finishes on a whole cell. From then on each step
        ' is exactly one cell, 25 pixels.
        Assert.True(WaitUntil(Function() p.Top Mod 25 = 0))
        Dim top As Integer = p.Top
        Assert.True(WaitUntil(Function() p.Top <> top))
        Assert.Equal(top + 25, p.Top)
    End Sub

    <Fact>
    Public Sub Preview_OffHidesIt_OnShowsItAtTheNextPiece()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Dim preview As FallingBlocksShape = b.PreviewFallingBlocksShape
        Press(b, Keys.S)
        Dim cb As CheckBox = Find(Of CheckBox)(f, "cbPreview")
        ' Turning the preview off hides the control and leaves the board with no preview, which is
        ' why the control was kept from before.
        cb.Checked = False
        Assert.False(preview.Visible)
        Assert.Null(b.PreviewFallingBlocksShape)
        cb.Checked = True
        Dim p As FallingBlocksShape = Piece(b)
        Press(b, Keys.Down)
        Assert.True(WaitUntil(Function() Piece(b) IsNot p))
        ' Once the box is back on, the preview is checked as shown after the next piece comes from
        ' the drop.
        Assert.True(preview.Visible)
    End Sub

    <Fact>
    Public Sub DelaySlider_SetsTheFallDelay()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim tb As TrackBar = Find(Of TrackBar)(f, "tbTetrisDelay")
        ' Setting Value does not raise Scroll, since a TrackBar raises it for the user's moves, so
        ' OnScroll is called by hand for Form1 to pass the value on.
        tb.Value = 300
        Raise(tb, "OnScroll", EventArgs.Empty)
        Assert.Equal(300, BoardOf(f).FallingBlocksDelay)
    End Sub

    <Fact>
    Public Sub Obstacles_StartWhite_ClearingThemAllAddsTheBonusAndOneMore()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Find(Of CheckBox)(f, "cbObstacle").Checked = True
        Find(Of RadioButton)(f, "rbExplode").Checked = True
        ' Obstacles are settled white cells.
        Dim white As Func(Of Cell, Boolean) = Function(c) Not c.Avail AndAlso c.CellColor = Color.White
        ' Boards of 11 rows or fewer take their obstacles as low as they fit.
        For Each n As Integer In {11, 10, 21}
            b.FallingBlocksRows = n
            Assert.True(Cells(b).Cast(Of Cell)().Any(white))
        Next
        Press(b, Keys.S)
        ' The distinct rows holding obstacles are collected and then filled, so that all of them
        ' become full at the drop.
        Dim rows As List(Of Integer) = Cells(b).Cast(Of Cell)().Where(white).Select(Function(c) c.CellPoint.Y).Distinct().ToList()
        Assert.NotEmpty(rows)
        For Each y As Integer In rows
            Fill(b, y)
        Next
        Press(b, Keys.Down)
        ' Each cleared row adds one, and clearing every obstacle adds 10, so two obstacle rows
        ' would give 12. The wait is twice the default.
        Assert.True(WaitUntil(Function() b.Score = rows.Count + 10, 10000))
        ' Afterwards the board's _obstaclenum is 2, and white obstacle cells are on the board
        ' again.
        Assert.Equal(2, Field(b, "_obstaclenum"))
        Assert.True(Cells(b).Cast(Of Cell)().Any(white))
    End Sub

    <Fact>
    Public Sub GridLines_OnAndOff()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        Dim b As FallingBlocksBoard = BoardOf(f)
        Press(b, Keys.S)
        ' The area is a one-pixel column at x = 25, where columns 0 and 1 meet, from y 100 to 399.
        Dim line As New Rectangle(25, 100, 1, 300)
        Dim gray As Func(Of Color, Boolean) = Function(c) c.ToArgb() = Color.Gray.ToArgb()
        Assert.True(AnyPixel(b, line, gray))
        ' Each change of the box redraws the board's picture at once, before it is read.
        Find(Of CheckBox)(f, "cbGridLines").Checked = False
        Assert.False(AnyPixel(b, line, gray))
        Find(Of CheckBox)(f, "cbGridLines").Checked = True
        Assert.True(AnyPixel(b, line, gray))
    End Sub

    ''' <summary>Runs the test with the named files beside the program and the MCI log in a file.</summary>
    Private Sub WithFiles(ByVal names As String(), ByVal test As Action(Of Func(Of String)))
        ' WINMM_LOG names the file the MCI commands go to, and heard() reads it back whole.
        Dim log As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("WINMM_LOG", log)
        Try
            For Each n As String In names
                ' The files are empty, so the test depends only on their names and place beside
                ' the program.
                IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, n), "")
            Next
            test(Function() IO.File.ReadAllText(log))
        Finally
            Environment.SetEnvironmentVariable("WINMM_LOG", Nothing)
            For Each n As String In names
                IO.File.Delete(IO.Path.Combine(Application.StartupPath, n))
            Next
            IO.File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub Sound_EachActionPlaysItsFileWhileSoundIsOn()
        WithFiles({"Blink.mp3", "Explode.mp3", "FadeOut.mp3", "SinkIn.mp3", "SlideOff.mp3", "SuckIn.mp3", "Left.wav", "Right.wav",
                   "Rotate.wav", "FastDown.wav", "EndGame.mp3", "Pause.mp3", "Error.mp3"},
            Sub(heard)
                Dim f As TestFallingBlocks.Form1 = OpenForm1()
                Dim b As FallingBlocksBoard = BoardOf(f)
                Press(b, Keys.S)
                ' Starting opens each file once under its action's name as alias, so the log holds
                ' the quoted path followed by alias Left.
                Assert.Contains("Left.wav"" alias Left", heard())
                Press(b, Keys.Left)
                ' A Left press plays that alias from its start.
                Assert.Contains("play Left from 0", heard())
                ' With sound off, neither a Right move nor ending the game with E may send a play
                ' command.
                Find(Of CheckBox)(f, "cbSoundOn").Checked = False
                Press(b, Keys.Right)
                Press(b, Keys.E)
                Assert.DoesNotContain("play Right", heard())
                Assert.DoesNotContain("play EndGame", heard())
            End Sub)
    End Sub

    <Fact>
    Public Sub BackgroundMusic_ShownWithItsFile_PlaysOnRepeatAndStops()
        WithFiles({"BackgroundMusic.mp3"},
            Sub(heard)
                Dim f As TestFallingBlocks.Form1 = OpenForm1()
                Dim cb As CheckBox = Find(Of CheckBox)(f, "cbBackgroundMusic")
                ' The music box is shown because BackgroundMusic.mp3 is beside the program.
                Assert.True(cb.Visible)
                cb.Checked = True
                Assert.Contains("BackgroundMusic.mp3"" alias backgroundmusic", heard())
                ' The music opens under the lower-case alias backgroundmusic and plays on repeat.
                ' Unchecking the box sends stop.
                Assert.Contains("play backgroundmusic repeat", heard())
                cb.Checked = False
                Assert.Contains("stop backgroundmusic", heard())
            End Sub)
        ' After WithFiles has deleted the file, a new Form1 hides the box.
        Assert.False(Find(Of CheckBox)(OpenForm1(), "cbBackgroundMusic").Visible)
    End Sub

    <Fact>
    Public Sub Tooltip_HoveringTheBoardTellsHowToStartAndStop()
        Dim f As TestFallingBlocks.Form1 = OpenForm1()
        ' The cursor is moved over the board so that the hover happens where a user's pointer
        ' would be.
        Cursor.Position = BoardOf(f).PointToScreen(New Point(100, 100))
        Raise(BoardOf(f), "OnMouseHover", EventArgs.Empty)
        ' The shown tip window is read from a private field of the ToolTip.
        Dim tip As Control = CType(Field(Field(f, "toolTip1"), "tooltip_window"), Control)
        Assert.Equal("Click to start/stop game", tip.Text)
        Assert.True(tip.Visible)
        ' The tip must not cover the cursor.
        Assert.False(tip.Bounds.Contains(Cursor.Position))
    End Sub
End Class
