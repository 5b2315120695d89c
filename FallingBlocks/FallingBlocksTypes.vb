''' <summary>
''' The pieces that FallingBlocksShape.CreateShape builds.
''' </summary>
Public Enum FallingBlocksShapeType
    _1x3
    _3x2
    _2x3
    _2x2
    _Zig
    L
    Z
    J
End Enum

''' <summary>
''' How each cell is drawn (FallingBlocksShape.UpdatePath).
''' </summary>
Public Enum CellShapeType
    Square
    Circle
    Diamond
    Triangle
End Enum

Public Enum RowRemovalAnimationType
    Blink
    SlideOff
    SinkIn
    FadeOut
    SuckIn
    Explode
    Random
End Enum

''' <summary>
''' The game keys. Each member has the name of the Keys member it stands for, because the board
''' matches keys by name.
''' </summary>
Public Enum FallingBlocksKeys
    Left
    Right
    Up
    Down
    Space
    E
    S
End Enum

''' <summary>
''' One cell of the board. A new cell is empty (Avail = True) until a piece is pasted on it.
''' </summary>
Public Class Cell
    Public CellPoint As Point
    Public CellColor As Color
    Public CellFillColor As Color
    Public Avail As Boolean = True

    Public Sub New(ByVal point As Point, ByVal color As Color)
        CellPoint = point
        CellColor = color
    End Sub
End Class
