''' <summary>
''' What the tests share: the board on a form as Form1 places it, the game keys pressed where the
''' board reads them, the message loop run for the timers, and a look at the board's own state.
''' </summary>
Public MustInherit Class BoardTest
    Implements IDisposable

    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
    Private ReadOnly _forms As New List(Of Form)

    ''' <summary>Reads a private field or property of the program's or the library's code.</summary>
    Protected Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim f As Reflection.FieldInfo = o.GetType().GetField(name, Hidden)
        If f Is Nothing Then Return o.GetType().GetProperty(name, Hidden).GetValue(o, Nothing)
        Return f.GetValue(o)
    End Function

    ''' <summary>Calls a protected handler, as the message loop would.</summary>
    Protected Shared Sub Raise(ByVal o As Object, ByVal name As String, ByVal e As EventArgs)
        o.GetType().GetMethod(name, Hidden).Invoke(o, New Object() {e})
    End Sub

    ''' <summary>Runs the message loop until the condition holds or the time is up.</summary>
    Protected Shared Function WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While Not condition()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        End While
        Return True
    End Function

    ''' <summary>Presses a key in the board's key box, where the board reads its game keys.</summary>
    Protected Shared Sub Press(ByVal board As FallingBlocksBoard, ByVal key As Keys)
        Raise(board.Controls.OfType(Of TextBox)().First(), "OnKeyDown", New KeyEventArgs(key))
    End Sub

    Protected Shared Function Piece(ByVal board As FallingBlocksBoard) As FallingBlocksShape
        Return CType(Field(board, "_ts"), FallingBlocksShape)
    End Function

    Protected Shared Function Cells(ByVal board As FallingBlocksBoard) As Cell(,)
        Return CType(Field(board, "_cells"), Cell(,))
    End Function

    Protected Shared Function Occupied(ByVal board As FallingBlocksBoard) As Integer
        Return Cells(board).Cast(Of Cell)().Count(Function(c) Not c.Avail)
    End Function

    ''' <summary>Settles red cells across a row, leaving the given columns empty.</summary>
    Protected Shared Sub Fill(ByVal board As FallingBlocksBoard, ByVal row As Integer, ByVal ParamArray empty As Integer())
        Dim c As Cell(,) = Cells(board)
        For x As Integer = 0 To c.GetLength(0) - 1
            If Array.IndexOf(empty, x) < 0 AndAlso c(x, row).Avail Then
                c(x, row).Avail = False
                c(x, row).CellColor = Color.Red
                c(x, row).CellFillColor = Color.DarkRed
            End If
        Next
    End Sub

    ''' <summary>True when a pixel of the board's image in the area passes the test.</summary>
    Protected Shared Function AnyPixel(ByVal board As FallingBlocksBoard, ByVal area As Rectangle, ByVal test As Func(Of Color, Boolean)) As Boolean
        Dim bmp As Bitmap = CType(board.BackgroundImage, Bitmap)
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If test(bmp.GetPixel(x, y)) Then Return True
            Next
        Next
        Return False
    End Function

    Protected Shared Function IsRed(ByVal c As Color) As Boolean
        Return c.R > 150 AndAlso c.G < 60 AndAlso c.B < 60
    End Function

    Protected Function Show(Of T As Form)(ByVal form As T) As T
        _forms.Add(form)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Form1 itself, shown.</summary>
    Protected Function OpenForm1() As TestFallingBlocks.Form1
        Return Show(New TestFallingBlocks.Form1())
    End Function

    Protected Shared Function BoardOf(ByVal form As Form) As FallingBlocksBoard
        Return CType(form.Controls("fallingblocksShapeBoard2"), FallingBlocksBoard)
    End Function

    Protected Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' A 10 by 20 board on its own form, with one red template piece of each given type, stepped
    ''' fall at the shortest delay.
    ''' </summary>
    Protected Function NewBoard(ByVal ParamArray types As FallingBlocksShapeType()) As FallingBlocksBoard
        Dim form As New Form()
        Dim board As New FallingBlocksBoard()
        For Each t As FallingBlocksShapeType In types
            Dim s As New FallingBlocksShape()
            board.Controls.Add(s)
            s.ShapeType = t
            s.FallingBlocksColor = Color.Red
        Next
        board.FallingBlocksDelay = 100
        form.ClientSize = New Size(300, 560)
        form.Controls.Add(board)
        Show(form)
        Return board
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In _forms
            For Each b As FallingBlocksBoard In f.Controls.OfType(Of FallingBlocksBoard)()
                CType(Field(b, "timer1"), Timer).Enabled = False
                CType(Field(b, "timer2"), Timer).Enabled = False
            Next
            f.Dispose()
        Next
    End Sub
End Class
