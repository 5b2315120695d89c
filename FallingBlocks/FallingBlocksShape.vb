' A game piece that is also a PictureBox. It keeps its cells as grid coordinates in _points, plus
' a rotation pivot, a center color with a darker fill color, and a pixel size per cell.
' CreateShape builds each piece type through the private constructor, which also works out the
' piece's extent in cells. The public constructor picks a random type and copies its data from
' such a template. The control can paint itself at its own origin, while DrawShape and EraseShape
' paint onto, and restore, the parent FallingBlocksBoard's BackgroundImage at the control's
' Location, so both need that board as Parent.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

<System.Serializable()> _
Partial Public Class FallingBlocksShape
    Inherits PictureBox

    ''' <summary>
    ''' Cell coordinates in blocks, relative to the piece's top-left cell; recalculate_size derives
    ''' _shapesize from them.
    ''' </summary>
    Dim _points As Point()
    ''' <summary>
    ''' Center color of each cell's gradient; _fillcolor, below, is the darker edge and outline
    ''' color derived from it in the FallingBlocksColor setter.
    ''' </summary>
    Friend _color As Color = Color.Black
    Friend _fillcolor As Color = Color.Black
    Private _pivot As Point
    Friend _shapesize As Size
    ''' <summary>
    ''' Pixels per cell; the BlockSize setter keeps it between 15 and 40 unless a board supplies it.
    ''' </summary>
    Private _blocksize As Integer = 25
    Private _shapetype As FallingBlocksShapeType
    Friend _blockshape As CellShapeType = CellShapeType.Square

    ''' <summary>
    ''' Marker pivot used by the _2x2 piece in place of a real cell; Point compares by value, so
    ''' callers can test against a fresh NoPivot.
    ''' </summary>
    Friend Shared ReadOnly Property NoPivot() As Point
        Get
            Return New Point(-99, -99)
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property browser; reads and writes pass straight through to the base
    ''' control.
    ''' </summary>
    <Browsable(False)> _
 Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
    End Property


    <Category("FallingBlocks"), _
     Description("Size of each block")> _
    Public Property BlockSize() As Integer
        Get
            Return _blocksize
        End Get
        Set(ByVal value As Integer)
            ' The type check is exact, so only a FallingBlocksBoard itself counts and not a
            ' subclass; then the board's block size replaces value entirely. Otherwise the value
            ' is clamped, e.g. 10 becomes 15 and 50 becomes 40.
            If Not (Me.Parent Is Nothing) AndAlso Me.Parent.GetType.Equals(GetType(FallingBlocksBoard)) Then
                _blocksize = CType(Me.Parent, FallingBlocksBoard).FallingBlocksBlockSize
            Else
                If value < 15 Then
                    value = 15
                End If

                If value > 40 Then
                    value = 40
                End If


                _blocksize = value
            End If
            ' The extent is recomputed before resizing, so a 3-by-2 piece at 25 pixels becomes 75
            ' by 50.
            recalculate_size()

            Size = New Size(_blocksize * _shapesize.Width, _blocksize * _shapesize.Height)
            Refresh()
        End Set
    End Property

    <Category("FallingBlocks"), _
     Description("Shape of the FallingBlocks piece")> _
    Public Property ShapeType() As FallingBlocksShapeType
        Get
            Return _shapetype
        End Get
        Set(ByVal value As FallingBlocksShapeType)

            _shapetype = value

            ' A throwaway template of the new type supplies points, pivot and extent; its color is
            ' not copied, so the current color stays.
            Dim f As FallingBlocksShape = CreateShape(_shapetype, _blocksize, _blockshape)

            _points = f._points
            _pivot = f._pivot
            _shapesize = f._shapesize

            Me.Size = New Size(_blocksize * _shapesize.Width, _blocksize * _shapesize.Height)
                Me.Refresh()
        End Set
    End Property

    <Category("FallingBlocks"), _
     Description("Color of the cells")> _
    Public Property FallingBlocksColor() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            ' White is refused with a message and nothing changes.
            If value.Equals(Color.White) Then
                MessageBox.Show("Please use other color than White")
            Else

                _color = value

                Debug.Print("FBS color1")

                Dim r As Integer = 0
                Dim g As Integer = 0
                Dim b As Integer = 0

                Try
                    r = _color.R
                Catch
                End Try


                Try
                    g = _color.G
                Catch
                End Try

                Try
                    b = _color.B
                Catch
                End Try

                ' The fill is 80% of each channel, truncated, with alpha 200; Lime (0,255,0) gives
                ' (0,204,0), and Gold (255,215,0) gives (204,172,0).
                r = CInt(Math.Truncate(r * 0.8))
                g = CInt(Math.Truncate(g * 0.8))
                b = CInt(Math.Truncate(b * 0.8))

                _fillcolor = Color.FromArgb(200, r, g, b)

                Debug.Print("FBS color2")
                Refresh()
            End If
        End Set
    End Property


    Friend ReadOnly Property FallingBlocksShapeSize() As Size
        Get
            Return _shapesize
        End Get
    End Property

    Friend ReadOnly Property FallingBlocksFillColor() As Color
        Get
            Return _fillcolor
        End Get
    End Property

    ''' <summary>
    ''' The setter invalidates so the control repaints, but it does not recompute the extent;
    ''' recalculate_size does that.
    ''' </summary>
    Friend Property FallingBlocksPoints() As Point()
        Get
            Return _points
        End Get
        Set(ByVal value As Point())
            _points = value
            Invalidate()
        End Set
    End Property


    Friend Property FallingBlocksPivot() As Point
        Get
            Return _pivot
        End Get
        Set(ByVal value As Point)
            _pivot = value
        End Set
    End Property

    ''' <summary>
    ''' Starts hidden with a transparent background, holding a randomly chosen piece type.
    ''' </summary>
    Sub New()
        Me.Visible = False

        'Select a random shape from FBS
        Dim ssa() As FallingBlocksShapeType = CType(System.Enum.GetValues(GetType(FallingBlocksShapeType)), FallingBlocksShapeType())
        Dim co As Integer = ssa.GetLength(0)

        Dim r As New Random
        ' Next(1000) gives 0 to 999, and Mod reduces it to an enum index; with co = 8, 537 gives
        ' index 1.
        Dim i As Integer = r.Next(1000) Mod co

        Dim f As FallingBlocksShape = CreateShape(ssa(i), _blocksize, _blockshape)

        _shapetype = ssa(i)
        _shapesize = f._shapesize

        Me.Size = New Size(_blocksize * _shapesize.Width, _blocksize * _shapesize.Height)
        ' Assigned through the property so the fill color is derived as well.
        Me.FallingBlocksColor = f.FallingBlocksColor
        _points = f._points
        _pivot = f._pivot
        Me.BackColor = Color.Transparent

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Used by CreateShape and Clone. The parameters share the fields' names, hence the Me
    ''' qualifiers.
    ''' </summary>
    Private Sub New(ByVal points As Point(), ByVal pivot As Point, ByVal color As Color, ByVal _blocksize As Integer, ByVal _blockshape As CellShapeType)
        Me.Visible = False

        _points = points
        _pivot = pivot
        Me.FallingBlocksColor = color
        Me._blocksize = _blocksize
        Me._blockshape = _blockshape
        recalculate_size()

    End Sub


    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
    End Sub

    ''' <summary>
    ''' Sets the size in cells from the points: the largest X + 1 by the largest Y + 1.
    ''' </summary>
    Friend Sub recalculate_size()
        ' An empty point array leaves the extent at 0 by 0. For _2x3 the largest X is 2 and the
        ' largest Y is 1, giving 3 by 2.
        Dim w As Integer = 0
        Dim h As Integer = 0
        For Each p As Point In _points
            w = Math.Max(w, p.X + 1)
            h = Math.Max(h, p.Y + 1)
        Next
        _shapesize = New Size(w, h)
    End Sub


    ''' <summary>
    ''' The new piece receives the same points array instance, so changing its elements affects both
    ''' pieces, while assigning a new array to one does not. _shapetype and Parent are not carried
    ''' over.
    ''' </summary>
    Friend Function Clone() As FallingBlocksShape
        Dim f As New FallingBlocksShape(FallingBlocksPoints, FallingBlocksPivot, FallingBlocksColor, _blocksize, _blockshape)
        f.Location = Me.Location
        f.Visible = Me.Visible

        Return f
    End Function


    ''' <summary>
    ''' Returns Nothing for a type with no case. Each case fixes the cells, the pivot and the base
    ''' color, and the private constructor derives the extent.
    ''' </summary>
    Friend Shared Function CreateShape(ByVal st As FallingBlocksShapeType, ByVal _blocksize As Integer, ByVal _blockshape As CellShapeType) As FallingBlocksShape
        Dim fbs As FallingBlocksShape = Nothing

        Select Case st

            Case FallingBlocksShapeType._1x3
                fbs = New FallingBlocksShape(New Point() {New Point(0, 0), _
                            New Point(1, 0), _
                            New Point(2, 0)}, _
                     New Point(1, 0), _
                     Color.Lime, _blocksize, _blockshape)

            Case FallingBlocksShapeType._3x2
                fbs = New FallingBlocksShape(New Point() {New Point(0, 0), _
                             New Point(0, 1), _
                             New Point(1, 1), _
                             New Point(2, 1)}, _
                     New Point(1, 1), _
                     Color.LightBlue, _blocksize, _blockshape)

            Case FallingBlocksShapeType._2x3
                fbs = New FallingBlocksShape(New Point() {New Point(0, 1), _
                         New Point(1, 1), _
                         New Point(2, 1), _
                         New Point(2, 0)}, _
                         New Point(1, 1), _
                         Color.Red, _blocksize, _blockshape)

            Case FallingBlocksShapeType._2x2
                fbs = New FallingBlocksShape(New Point() {New Point(0, 0), _
                               New Point(0, 1), _
                               New Point(1, 1), _
                               New Point(1, 0)}, _
                       NoPivot, _
                       Color.Blue, _blocksize, _blockshape)


            Case FallingBlocksShapeType._Zig
                fbs = New FallingBlocksShape(New Point() {New Point(1, 0), _
                              New Point(1, 1), _
                              New Point(0, 1), _
                              New Point(2, 1)}, _
                       New Point(1, 1), _
                       Color.Gold, _blocksize, _blockshape)

            Case FallingBlocksShapeType.L
                fbs = New FallingBlocksShape(New Point() {New Point(0, 0), _
                             New Point(1, 0), _
                             New Point(1, 1), _
                             New Point(2, 1)},
                             New Point(1, 1), _
                             Color.Khaki, _blocksize, _blockshape)

            Case FallingBlocksShapeType.Z
                fbs = New FallingBlocksShape(New Point() {New Point(0, 1), _
                            New Point(1, 1), _
                            New Point(1, 0), _
                            New Point(2, 0)}, _
                     New Point(1, 1), _
                     Color.LightPink, _blocksize, _blockshape)

            Case FallingBlocksShapeType.J
                fbs = New FallingBlocksShape(New Point() {New Point(0, 0), _
                            New Point(1, 1), _
                            New Point(2, 2)}, New Point(1, 1), Color.Orange, _blocksize, _blockshape)

        End Select


        ' The type is recorded only when a piece was built.
        If Not (fbs Is Nothing) Then
            fbs._shapetype = st
        End If

        Return fbs
    End Function


    ''' <summary>
    ''' Restores the board background under each cell at the current Location by copying the same
    ''' pixel square from the board's StoredImage into its BackgroundImage. It must run before
    ''' Location changes, or the old cells stay drawn. The block size comes from the argument, not
    ''' the field.
    ''' </summary>
    Friend Sub EraseShape(ByVal _blocksize As Integer)

        Dim _backgroundlayer As Image = CType(Me.Parent, FallingBlocksBoard).BackgroundImage
        Dim _storedbackground As Image = CType(Me.Parent, FallingBlocksBoard).StoredImage
        Dim G As Graphics = Graphics.FromImage(_backgroundlayer)
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        For Each p As Point In _points
            ' Source and destination squares coincide: cell (2,1) at block size 25 and Location
            ' (100,50) copies the 25-by-25 square at (150,75).
            G.DrawImage(_storedbackground, p.X * _blocksize + Me.Location.X, p.Y * _blocksize + Me.Location.Y, New Rectangle(New Point(p.X * _blocksize + Me.Location.X, p.Y * _blocksize + Me.Location.Y), New System.Drawing.Size(_blocksize, _blocksize)), GraphicsUnit.Pixel)
        Next

        G.Dispose()

    End Sub


    ''' <summary>
    ''' Adds one cell's outline to the path at pixel offset (sx,sy). When cellsize is smaller than
    ''' _blocksize, borderoffset centers it, e.g. 25 and 21 give 2. Circle and square are drawn
    ''' cellsize - 2 wide.
    ''' </summary>
    Friend Shared Sub UpdatePath(ByRef p As GraphicsPath, ByVal sx As Integer, ByVal sy As Integer, ByVal x As Integer, ByVal y As Integer, ByVal _cellshapetype As CellShapeType, ByVal _blocksize As Integer, ByVal cellsize As Integer)
        Dim borderoffset As Integer = (_blocksize - cellsize) \ 2


        Select Case _cellshapetype
            Case CellShapeType.Circle
                p.AddEllipse(x * _blocksize + sx + borderoffset, y * _blocksize + sy + borderoffset, cellsize - 2, cellsize - 2)

            Case CellShapeType.Square
                p.AddRectangle(New Rectangle(x * _blocksize + sx + borderoffset, y * _blocksize + sy + borderoffset, cellsize - 2, cellsize - 2))

            Case CellShapeType.Diamond
                ' The diamond uses floating division for PointF corners, while the triangle below
                ' uses integer division because it builds Point corners.
                p.AddPolygon(New PointF() {New PointF(x * _blocksize + sx + 1 + borderoffset, y * _blocksize + sy + cellsize / 2 + borderoffset), _
                                  New PointF(x * _blocksize + sx + cellsize / 2 + borderoffset, y * _blocksize + sy + 1 + borderoffset), _
                                  New PointF(x * _blocksize + sx + cellsize - 1 + borderoffset, y * _blocksize + sy + cellsize / 2 + borderoffset), _
                                  New PointF(x * _blocksize + sx + cellsize / 2 + borderoffset, y * _blocksize + sy + cellsize - 1 + borderoffset)})

            Case CellShapeType.Triangle
                p.AddPolygon(New Point() {New Point(x * _blocksize + sx + 1 + borderoffset, y * _blocksize + sy + cellsize - 1 + borderoffset), _
                                         New Point(x * _blocksize + sx + cellsize - 1 + borderoffset, y * _blocksize + sy + cellsize - 1 + borderoffset), _
                                         New Point(x * _blocksize + sx + cellsize \ 2 + borderoffset, y * _blocksize + sy + 1 + borderoffset)})
        End Select

    End Sub


    Private Sub PaintShape(ByVal pts As Point(), ByVal sx As Integer, ByVal sy As Integer, ByVal g As Graphics)
        Dim path As GraphicsPath
        Dim br As PathGradientBrush

        ' Each cell gets its own path, so each is filled with its own radial gradient from _color
        ' at the center to _fillcolor at the edge. Brush, pen and path are disposed each pass.
        For Each p As Point In pts

            path = New GraphicsPath

            UpdatePath(path, sx, sy, p.X, p.Y, _blockshape, _blocksize, _blocksize)

            br = New PathGradientBrush(path)

            br.CenterColor = _color
            br.SurroundColors = New Color() {_fillcolor}

            g.FillPath(br, path)

            Dim pen As New Pen(_fillcolor, 1)
            g.DrawPath(pen, path)
            pen.Dispose()

            br.Dispose()
            path.Dispose()

        Next

    End Sub


    ''' <summary>
    ''' Paints the piece into the board's BackgroundImage at Location and then refreshes the board;
    ''' the parent must be a FallingBlocksBoard.
    ''' </summary>
    Friend Sub DrawShape(ByVal _blocksize As Integer)

        Dim _backgroundlayer As Image = CType(Me.Parent, FallingBlocksBoard).BackgroundImage
        Dim G As Graphics = Graphics.FromImage(_backgroundlayer)
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        PaintShape(_points, Me.Location.X, Me.Location.Y, G)

        G.Dispose()

        CType(Me.Parent, FallingBlocksBoard).Refresh()
    End Sub


    ''' <summary>
    ''' Puts Size back to block size times the extent in cells.
    ''' </summary>
    Private Sub FallingBlocksShape_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Size = New Size(_blocksize * _shapesize.Width, _blocksize * _shapesize.Height)
    End Sub


    ''' <summary>
    ''' Paints at (0,0) in control coordinates; any exception is shown in a message box, and the
    ''' base paint still runs afterwards.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            Dim g As Graphics = e.Graphics

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            PaintShape(_points, 0, 0, g)

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

        MyBase.OnPaint(e)
    End Sub

End Class
