''' <summary>
''' The rules of the library's public members that the jobs rest on.
''' </summary>
Public Class LibraryTests
    Inherits BoardTest

    <Fact>
    Public Sub Board_RowsColumnsBlockSizeAndDelayAreClamped()
        ' With no types given, NewBoard makes a board with no template pieces.
        Dim b As FallingBlocksBoard = NewBoard()
        b.FallingBlocksRows = 4
        b.FallingBlocksColumns = 4
        ' Rows and columns are clamped to 10 through 30, so 4 becomes 10 and 31 becomes 30.
        Assert.Equal(10, b.FallingBlocksRows)
        Assert.Equal(10, b.FallingBlocksColumns)
        b.FallingBlocksRows = 31
        b.FallingBlocksColumns = 31
        Assert.Equal(30, b.FallingBlocksRows)
        Assert.Equal(30, b.FallingBlocksColumns)
        b.FallingBlocksRows = 12
        Assert.Equal(12, b.FallingBlocksRows)
        ' Block size is clamped to 15 through 40, and the board's size follows it: 30 columns and
        ' 12 rows at 15 pixels give 451 by 181.
        b.FallingBlocksBlockSize = 14
        Assert.Equal(15, b.FallingBlocksBlockSize)
        Assert.Equal(New Size(30 * 15 + 1, 12 * 15 + 1), b.Size)
        b.FallingBlocksBlockSize = 41
        Assert.Equal(40, b.FallingBlocksBlockSize)
        ' The delay is clamped to 100 through 1000.
        b.FallingBlocksDelay = 99
        Assert.Equal(100, b.FallingBlocksDelay)
        b.FallingBlocksDelay = 1001
        Assert.Equal(1000, b.FallingBlocksDelay)
    End Sub

    <Fact>
    Public Sub Board_BackgroundImageIsCroppedAroundItsCentreAndScaled()
        Dim img As New Bitmap(800, 600)
        Using g As Graphics = Graphics.FromImage(img)
            g.Clear(Color.Blue)
            g.FillRectangle(Brushes.Red, 0, 0, 400, 600)
        End Using
        Dim b As FallingBlocksBoard = NewBoard()
        b.BackgroundImage = img
        Dim bmp As Bitmap = CType(b.BackgroundImage, Bitmap)
        ' The board, 10 by 20 cells at 25 pixels, is 250 by 500 pixels.
        Assert.Equal(New Size(250, 500), bmp.Size)
        ' The 300 by 600 middle of the picture fills the board: its left half red, right half blue.
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(110, 250).ToArgb())
        ' The crop runs from x 250 to 549 and is scaled by 250 / 300. The red-blue border at 400
        ' therefore lands at (400 - 250) * 250 / 300 = 125, so x 110 is red and x 140 is blue.
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(140, 250).ToArgb())
    End Sub

    <Fact>
    Public Sub Shape_EachTypeHasItsSizeInCells_BlockSizeIsClampedOrTheBoards()
        Dim sizes As New Dictionary(Of FallingBlocksShapeType, Size) From {
            {FallingBlocksShapeType._1x3, New Size(3, 1)}, {FallingBlocksShapeType._3x2, New Size(3, 2)},
            {FallingBlocksShapeType._2x3, New Size(3, 2)}, {FallingBlocksShapeType._2x2, New Size(2, 2)},
            {FallingBlocksShapeType._Zig, New Size(3, 2)}, {FallingBlocksShapeType.L, New Size(3, 2)},
            {FallingBlocksShapeType.Z, New Size(3, 2)}, {FallingBlocksShapeType.J, New Size(3, 3)}}
        ' The table must hold one entry for each member of the enum.
        Assert.Equal(sizes.Count, [Enum].GetValues(GetType(FallingBlocksShapeType)).Length)
        Dim s As New FallingBlocksShape()
        ' A new shape already has a pivot before any type is set.
        Assert.NotEqual(Point.Empty, Field(s, "FallingBlocksPivot"))
        For Each kv As KeyValuePair(Of FallingBlocksShapeType, Size) In sizes
            s.ShapeType = kv.Key
            ' Each type's size is its width and height in cells times the default 25 pixels. For
            ' example, J at 3 by 3 cells gives 75 by 75.
            Assert.Equal(New Size(kv.Value.Width * 25, kv.Value.Height * 25), s.Size)
        Next
        ' The pivot comes with the type: J turns around its middle cell.
        Assert.Equal(New Point(1, 1), Field(s, "FallingBlocksPivot"))
        ' J is the last type the loop sets. A block size of 10 is raised to 15, so its 3 by 3
        ' cells give 45 by 45, and 50 is cut to 40.
        s.BlockSize = 10
        Assert.Equal(New Size(45, 45), s.Size)
        s.BlockSize = 50
        Assert.Equal(40, s.BlockSize)
        Dim b As FallingBlocksBoard = NewBoard()
        b.Controls.Add(s)
        ' Inside a board, the shape takes the board's 25-pixel cells whatever block size it is
        ' given, so 30 stays 25 and J is 75 by 75.
        s.BlockSize = 30
        Assert.Equal(25, s.BlockSize)
        Assert.Equal(New Size(75, 75), s.Size)
    End Sub

    <Fact>
    Public Sub Shape_FillIsEightyPercentAtAlpha200_WhiteIsRefused()
        Dim s As New FallingBlocksShape()
        s.FallingBlocksColor = Color.FromArgb(173, 10, 255)
        ' The fill is each channel at 80 percent with alpha 200. For example, 173 * 0.8 = 138.4
        ' gives 138, 10 gives 8, and 255 gives 204.
        Assert.Equal(Color.FromArgb(200, 138, 8, 204), Field(s, "FallingBlocksFillColor"))
        ' The refusal is a message box; a timer closes it as a user would.
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        ' Any modal form, here the message box, is closed. The
                                        ' box's own message loop is what lets this timer tick.
                                        If f.Modal Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        ' White is refused, leaving the colour and its fill as they were.
        s.FallingBlocksColor = Color.White
        closer.Dispose()
        Assert.Equal(Color.FromArgb(173, 10, 255), s.FallingBlocksColor)
        Assert.Equal(Color.FromArgb(200, 138, 8, 204), Field(s, "FallingBlocksFillColor"))
    End Sub
End Class
