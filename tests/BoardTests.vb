''' <summary>
''' The game's jobs, on a board as Form1 places it, through the keys and calls that the board
''' takes.
''' </summary>
Public Class BoardTests
    Inherits BoardTest

    <Fact>
    Public Sub Move_LeftAndRightMoveACell_WallsAndCellsStopThePiece()
        ' NewBoard gives a board of 10 columns and 20 rows with 25-pixel cells and one red 1x3
        ' template piece, and S starts the game.
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        Dim x As Integer = p.Left
        ' One Left press moves the piece one cell, 25 pixels. Press calls the key handler directly
        ' without running the message loop, so the fall timer cannot move the piece between the
        ' presses and the checks.
        Press(b, Keys.Left)
        Assert.Equal(x - 25, p.Left)
        Press(b, Keys.Right)
        Assert.Equal(x, p.Left)
        ' Ten presses are more than a 10-column board needs from any start column, so the extra
        ' presses must stop at the wall at 0.
        For i As Integer = 1 To 10
            Press(b, Keys.Left)
        Next
        Assert.Equal(0, p.Left)
        ' The 3-wide piece now covers columns 0 to 2, and p.Top \ 25 is its row, so a settled cell
        ' in column 3 of that row must refuse the Right move.
        Cells(b)(3, p.Top \ 25).Avail = False
        Press(b, Keys.Right)
        Assert.Equal(0, p.Left)
    End Sub

    <Fact>
    Public Sub Rotate_TurnsAQuarterAroundThePivotCell_FourTurnsComeBack()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._Zig)
        Press(b, Keys.S)
        Dim start As FallingBlocksShape = Piece(b)
        ' The pivot is held in the piece's own cells. Adding the piece's cell offset, Left \ 25
        ' and Top \ 25, gives the board cell it turns around.
        Dim pivotCell As Func(Of FallingBlocksShape, Point) = Function(s) Point.Add(CType(Field(s, "FallingBlocksPivot"), Point), New Size(s.Left \ 25, s.Top \ 25))
        ' Sorting by X * 100 + Y puts the cells in one fixed order, so two pieces' lists compare
        ' as sequences. For example, (2, 1) sorts as 201.
        Dim cellsOf As Func(Of FallingBlocksShape, IEnumerable(Of Point)) = Function(s) CType(Field(s, "FallingBlocksPoints"), Point()).Select(Function(q) Point.Add(q, New Size(s.Left \ 25, s.Top \ 25))).OrderBy(Function(q) q.X * 100 + q.Y).ToList()
        Press(b, Keys.Up)
        ' A turn replaces the piece with a new object rather than changing it.
        Assert.NotSame(start, Piece(b))
        Assert.Equal(pivotCell(start), pivotCell(Piece(b)))
        Assert.NotEqual(cellsOf(start), cellsOf(Piece(b)))
        ' Three more turns make four quarter turns in all. They must bring back the starting
        ' cells, and the pivot must never move.
        For i As Integer = 2 To 4
            Press(b, Keys.Up)
            Assert.Equal(pivotCell(start), pivotCell(Piece(b)))
        Next
        Assert.Equal(cellsOf(start), cellsOf(Piece(b)))
    End Sub

    <Fact>
    Public Sub Rotate_LineStandsAndLies_BlockedTurnsLeaveThePiece_2x2NeverTurns()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        ' Standing at the top row would reach above the board.
        Press(b, Keys.Up)
        Assert.Same(p, Piece(b))
        ' Waiting for Top = 25 lets the timer bring the piece down to row 1, so a standing line
        ' through its middle cell spans rows 0 to 2.
        Assert.True(WaitUntil(Function() p.Top = 25))
        Press(b, Keys.Up)
        Assert.Equal(New Size(25, 75), Piece(b).Size)
        ' The line stands in the middle column of the three it lay on, one cell right of its old
        ' Left, starting at row 0.
        Assert.Equal(New Point(p.Left + 25, 0), Piece(b).Location)
        For i As Integer = 1 To 10
            Press(b, Keys.Left)
        Next
        p = Piece(b)
        ' Standing in column 0, lying around its middle cell would need column -1, so the turn is
        ' refused and the same object stays.
        Press(b, Keys.Up)
        Assert.Same(p, Piece(b))
        Press(b, Keys.Right)
        ' After Right the line stands in column 1, and lying would cover row 1 across columns 0 to
        ' 2, so a settled cell at (2, 1) must block it.
        Cells(b)(2, 1).Avail = False
        Press(b, Keys.Up)
        Assert.Same(p, Piece(b))
        Cells(b)(2, 1).Avail = True
        Press(b, Keys.Up)
        Assert.Equal(New Size(75, 25), Piece(b).Size)
        ' Once (2, 1) is freed, the line lies on row 1 across columns 0 to 2.
        Assert.Equal(New Point(0, 25), Piece(b).Location)

        b = NewBoard(FallingBlocksShapeType._2x2)
        Press(b, Keys.S)
        p = Piece(b)
        Dim pts As Point() = CType(Field(p, "FallingBlocksPoints"), Point())
        Press(b, Keys.Up)
        Assert.Same(p, Piece(b))
        ' The 2x2 keeps both its object and its very points array, so a square's turn builds
        ' nothing.
        Assert.Same(pts, Field(p, "FallingBlocksPoints"))
    End Sub

    <Fact>
    Public Sub Drop_LandsAtOnce_ThePieceSettlesAndTheNextComes()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        Press(b, Keys.Down)
        ' Down drops the piece at once to row 19, the bottom row, 19 * 25 = 475 pixels down.
        Assert.Equal(19 * 25, p.Top)
        ' The settling and the next piece come from the timer, so the message loop must run.
        Assert.True(WaitUntil(Function() Piece(b) IsNot p))
        Dim c As Cell(,) = Cells(b)
        For x As Integer = p.Left \ 25 To p.Left \ 25 + 2
            Assert.False(c(x, 19).Avail)
            Assert.Equal(Color.Red, c(x, 19).CellColor)
        Next
        ' Exactly the three cells of the landed piece are settled, in the template's red.
        Assert.Equal(3, Occupied(b))
        Assert.True(b.Controls.Contains(Piece(b)))
        Assert.Equal(0, Piece(b).Top)
    End Sub

    <Fact>
    Public Sub LandAndClear_SeveralFullRowsGo_RowsAboveMoveDown_EachAddsOne()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Dim x As Integer = Piece(b).Left \ 25
        ' The piece lands on three cells of row 18 and fills row 17; row 19 is full already.
        Fill(b, 19)
        For i As Integer = x To x + 2
            Cells(b)(i, 18).Avail = False
        Next
        Fill(b, 17, x, x + 1, x + 2)
        Cells(b)(9, 16).Avail = False
        Press(b, Keys.Down)
        Assert.True(WaitUntil(Function() b.Score = 2))
        Dim c As Cell(,) = Cells(b)
        ' Row 18's cells drop one row, past cleared row 19. Row 16's cell drops two rows, past
        ' both cleared rows, to (9, 18). That leaves 3 + 1 = 4 settled cells.
        Assert.False(c(x + 2, 19).Avail)
        Assert.False(c(9, 18).Avail)
        Assert.Equal(4, Occupied(b))
    End Sub

    <Theory>
    <InlineData(RowRemovalAnimationType.Blink)>
    <InlineData(RowRemovalAnimationType.SlideOff)>
    <InlineData(RowRemovalAnimationType.SinkIn)>
    <InlineData(RowRemovalAnimationType.FadeOut)>
    <InlineData(RowRemovalAnimationType.SuckIn)>
    <InlineData(RowRemovalAnimationType.Explode)>
    <InlineData(RowRemovalAnimationType.Random)>
    Public Sub RowRemovalAnimation_RemovesTheFullRow_ExplodeBurstsIt(ByVal animation As RowRemovalAnimationType)
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        b.RowRemovalAnimation = animation
        Press(b, Keys.S)
        Dim x As Integer = Piece(b).Left \ 25
        ' Only the piece's columns of row 19 are left empty, so its landing completes that row,
        ' and the settled cell at (0, 18) must then fall to row 19.
        Fill(b, 19, x, x + 1, x + 2)
        Cells(b)(0, 18).Avail = False
        ' Nothing red stands above row 19, so red there during the animation can only be particles.
        Dim burst As Boolean = False
        ' The checked band is rows 17 and 18 across all 10 columns. It counts only while the score
        ' is still 0, that is, before the row is removed and counted.
        AddHandler b.Paint, Sub(s, e) burst = burst OrElse (b.Score = 0 AndAlso AnyPixel(b, New Rectangle(0, 17 * 25, 250, 50), AddressOf IsRed))
        Press(b, Keys.Down)
        Assert.True(WaitUntil(Function() b.Score = 1))
        Assert.False(Cells(b)(0, 19).Avail)
        Assert.Equal(1, Occupied(b))
        ' Every animation must remove the row, but only Explode has to show its burst.
        If animation = RowRemovalAnimationType.Explode Then Assert.True(burst)
    End Sub

    <Fact>
    Public Sub Pause_SpaceStopsTheFallAndResumesIt()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        Press(b, Keys.Space)
        ' A paused board paints bright yellow (high red and green with little blue) into the band
        ' across its middle, pixels 240 to 259 down.
        Assert.True(AnyPixel(b, New Rectangle(0, 240, 250, 20), Function(c) c.R > 200 AndAlso c.G > 200 AndAlso c.B < 60))
        ' With a 100 ms delay the piece would have stepped several times in 500 ms, so this wait
        ' must time out.
        Assert.False(WaitUntil(Function() p.Top > 0, 500))
        Press(b, Keys.Space)
        Assert.True(WaitUntil(Function() p.Top > 0))
        ' In smooth mode a pause right after a drop holds the landing too.
        b.SmoothAnimation = True
        ' Pressing Down then Space at once pauses before the landing ends, so the next piece must
        ' not come until Space is pressed again.
        Press(b, Keys.Down)
        Press(b, Keys.Space)
        Assert.False(WaitUntil(Function() Piece(b) IsNot p, 500))
        Press(b, Keys.Space)
        Assert.True(WaitUntil(Function() Piece(b) IsNot p))
    End Sub

    <Fact>
    Public Sub End_EOrAClickEndsTheGame_GameOverIsRaised_ThePieceStays()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Dim ended As Integer = 0
        AddHandler b.GameOver, Sub(s, e) ended += 1
        Press(b, Keys.S)
        Dim p As FallingBlocksShape = Piece(b)
        Press(b, Keys.E)
        Assert.Equal(1, ended)
        ' Ending removes the falling piece from the board's controls but keeps its cells settled
        ' in row 0.
        Assert.False(b.Controls.Contains(p))
        Assert.False(Cells(b)(p.Left \ 25, 0).Avail)
        ' With the game over, a click starts a new game with a piece on the board, and a second
        ' click ends that game too.
        Raise(b, "OnClick", EventArgs.Empty)
        Assert.True(b.Controls.Contains(Piece(b)))
        Raise(b, "OnClick", EventArgs.Empty)
        Assert.Equal(2, ended)
    End Sub

    <Fact>
    Public Sub GameOver_ANewPieceThatCannotBePlacedEndsTheGame()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Dim ended As Integer = 0
        AddHandler b.GameOver, Sub(s, e) ended += 1
        Press(b, Keys.S)
        Dim x As Integer = Piece(b).Left \ 25
        ' The piece lands on row 1 at once; row 0 is then full but for column 0, where no new
        ' piece fits.
        Fill(b, 0, 0, x, x + 1, x + 2)
        Fill(b, 1, 0)
        ' The game-over check runs when the timer settles the piece, so the event comes only while
        ' the message loop runs.
        Assert.True(WaitUntil(Function() ended = 1))
        ' Neither row 0 nor row 1 is ever full, as each lacks column 0, so no row is counted.
        Assert.Equal(0, b.Score)
    End Sub

    <Fact>
    Public Sub Restart_ClearsTheOldCellsAndTheScore()
        Dim b As FallingBlocksBoard = NewBoard(FallingBlocksShapeType._1x3)
        Press(b, Keys.S)
        Press(b, Keys.Down)
        Dim p As FallingBlocksShape = Piece(b)
        Assert.True(WaitUntil(Function() Piece(b) IsNot p))
        ' The score is set by hand so that the restart can be seen to zero it.
        b.Score = 5
        Press(b, Keys.E)
        ' After ending, the three landed cells and the piece left settled at the top are still
        ' occupied.
        Assert.True(Occupied(b) > 3)
        Press(b, Keys.S)
        ' S on an ended game clears every cell and the score before the new piece comes.
        Assert.Equal(0, Occupied(b))
        Assert.Equal(0, b.Score)
        Assert.True(b.Controls.Contains(Piece(b)))
    End Sub
End Class
