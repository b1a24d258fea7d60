Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>
    ''' A background grid of cells drawn as dots, crosses or lines, to which points can snap.
    ''' UnboundedSpots (a spot mask) stretches it past its bounds on those sides.
    ''' </summary>
    <Serializable()> _
    Public Class GoGrid
        Inherits GoRectangle

        Public Sub New()
            MyBase.New()
            Pen = Nothing
            Brush = Nothing
            Selectable = False
            Resizable = False
            Deletable = False
            Copyable = False
            Movable = False
        End Sub

        Public Property Style() As GoViewGridStyle
            Get
                Return myStyle
            End Get
            Set(ByVal value As GoViewGridStyle)
                myStyle = value
            End Set
        End Property

        Public Property CellSize() As SizeF
            Get
                Return myCellSize
            End Get
            Set(ByVal value As SizeF)
                If value.Width > 0 AndAlso value.Height > 0 Then myCellSize = value
            End Set
        End Property

        Public Property Origin() As PointF
            Get
                Return myOrigin
            End Get
            Set(ByVal value As PointF)
                myOrigin = value
            End Set
        End Property

        ''' <summary>When True, Origin is an offset from the grid's top-left corner.</summary>
        Public Property OriginRelative() As Boolean
            Get
                Return myOriginRelative
            End Get
            Set(ByVal value As Boolean)
                myOriginRelative = value
            End Set
        End Property

        Public Property UnboundedSpots() As Integer
            Get
                Return myUnboundedSpots
            End Get
            Set(ByVal value As Integer)
                myUnboundedSpots = value
            End Set
        End Property

        Public ReadOnly Property IsUnbounded() As Boolean
            Get
                Return myUnboundedSpots <> 0
            End Get
        End Property

        Public Property CellColors() As Color(,)
            Get
                Return myCellColors
            End Get
            Set(ByVal value As Color(,))
                If value IsNot Nothing Then myCellColors = value
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return myLineColor
            End Get
            Set(ByVal value As Color)
                myLineColor = value
            End Set
        End Property

        Public Property LineWidth() As Single
            Get
                Return myLineWidth
            End Get
            Set(ByVal value As Single)
                myLineWidth = value
            End Set
        End Property

        Public Property LineDashStyle() As DashStyle
            Get
                Return myLineDashStyle
            End Get
            Set(ByVal value As DashStyle)
                myLineDashStyle = value
            End Set
        End Property

        ''' <summary>
        ''' When OriginRelative is True (the default), Origin is added to the top-left of Bounds.
        ''' For example, Bounds at (100,40) with Origin (5,0) puts the grid origin at (105,40).
        ''' Otherwise Origin is used as an absolute point.
        ''' </summary>
        Private ReadOnly Property EffectiveOrigin() As PointF
            Get
                If myOriginRelative Then
                    Dim b As RectangleF = Bounds
                    Return New PointF(b.X + myOrigin.X, b.Y + myOrigin.Y)
                End If
                Return myOrigin
            End Get
        End Property

        ''' <summary>The grid point nearest p.</summary>
        Public Overridable Function FindNearestGridPoint(ByVal p As PointF, ByVal obj As GoObject) As PointF
            ' Each coordinate snaps independently to the nearest multiple of the cell size counted
            ' from the effective origin. With origin (10,10), cell 50x50 and p=(73,40):
            ' (73-10)/50=1.26 rounds to 1, so x=60; (40-10)/50=0.6 rounds to 1, so y=60.
            ' Math.Round rounds halves to even, so a quotient of exactly 2.5 snaps to 2.
            Dim o As PointF = EffectiveOrigin
            Dim cw As Single = myCellSize.Width, ch As Single = myCellSize.Height
            Dim x As Single = CSng(o.X + Math.Round((p.X - o.X) / cw) * cw)
            Dim y As Single = CSng(o.Y + Math.Round((p.Y - o.Y) / ch) * ch)
            Return New PointF(x, y)
        End Function

        ''' <summary>The area to paint: the bounds, stretched on the unbounded sides up to clip.</summary>
        Private Function PaintArea(ByVal clip As RectangleF) As RectangleF
            Dim r As RectangleF = Bounds
            If Not IsUnbounded Then Return r
            ' Bits of the UnboundedSpots mask are tested in groups. Any left spot frees the left
            ' edge, any top spot the top edge, and so on, so a corner spot frees two edges.
            Dim x1 As Single = r.X, y1 As Single = r.Y, x2 As Single = r.Right, y2 As Single = r.Bottom
            ' The Min and Max calls only ever grow the rectangle outward toward the clip. A side
            ' that already reaches past the clip keeps its own edge.
            If (myUnboundedSpots And (TopLeft Or BottomLeft Or MiddleLeft)) <> 0 Then x1 = Math.Min(x1, clip.X)
            If (myUnboundedSpots And (TopLeft Or TopRight Or TopCenter)) <> 0 Then y1 = Math.Min(y1, clip.Y)
            If (myUnboundedSpots And (TopRight Or BottomRight Or MiddleRight)) <> 0 Then x2 = Math.Max(x2, clip.Right)
            If (myUnboundedSpots And (BottomRight Or BottomLeft Or BottomCenter)) <> 0 Then y2 = Math.Max(y2, clip.Bottom)
            Return New RectangleF(x1, y1, x2 - x1, y2 - y1)
        End Function

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            ' Painting is limited to the part of the grid that is both inside the paint area and
            ' visible. If that intersection is empty or has no size, nothing is drawn.
            Dim clip As RectangleF = g.VisibleClipBounds
            Dim area As RectangleF = PaintArea(clip)
            area.Intersect(clip)
            If area.Width <= 0 OrElse area.Height <= 0 Then Return
            If Brush IsNot Nothing Then g.FillRectangle(Brush, area)
            Dim o As PointF = EffectiveOrigin
            Dim cw As Single = myCellSize.Width, ch As Single = myCellSize.Height
            Dim colors As Color(,) = myCellColors
            Dim ncx As Integer = colors.GetUpperBound(0) + 1, ncy As Integer = colors.GetUpperBound(1) + 1
            ' Index ranges cover every cell that touches the area, by flooring the start and
            ' ceiling the end. With area.X=120, area.Right=330, origin x 10 and cell width 50:
            ' Floor(110/50)=2 and Ceiling(320/50)=7, so columns 2 to 7 span x=110 to 360.
            Dim i0 As Integer = CInt(Math.Floor((area.X - o.X) / cw)), i1 As Integer = CInt(Math.Ceiling((area.Right - o.X) / cw))
            Dim j0 As Integer = CInt(Math.Floor((area.Y - o.Y) / ch)), j1 As Integer = CInt(Math.Ceiling((area.Bottom - o.Y) / ch))
            ' Cell colours are painted only when there are real colours. The default single
            ' Color.Empty entry, or an empty array, skips the whole fill pass.
            If ncx > 0 AndAlso ncy > 0 AndAlso Not (ncx = 1 AndAlso ncy = 1 AndAlso colors(0, 0) = Color.Empty) Then
                For i As Integer = i0 To i1
                    For j As Integer = j0 To j1
                        ' Cell colours tile across the grid by wrapping the cell indices. VB's Mod
                        ' keeps the sign of the dividend, so the extra +n and second Mod map
                        ' negative indices into range. For example, i=-1 with ncx=3 gives (-1+3)
                        ' Mod 3 = 2.
                        Dim c As Color = colors(((i Mod ncx) + ncx) Mod ncx, ((j Mod ncy) + ncy) Mod ncy)
                        ' Entries equal to Color.Empty leave their cell unfilled, so the Brush
                        ' fill or whatever is underneath shows through.
                        If c <> Color.Empty Then
                            Using b As New SolidBrush(c)
                                g.FillRectangle(b, o.X + i * cw, o.Y + j * ch, cw, ch)
                            End Using
                        End If
                    Next
                Next
            End If
            If myStyle = GoViewGridStyle.None Then Return
            Using p As New Pen(myLineColor, myLineWidth)
                p.DashStyle = myLineDashStyle
                Select Case myStyle
                    Case GoViewGridStyle.Dot
                        Using b As New SolidBrush(myLineColor)
                            For i As Integer = i0 To i1
                                For j As Integer = j0 To j1
                                    ' A dot is a square placed at each grid intersection, sized by
                                    ' LineWidth but never smaller than 1. The default width of 0
                                    ' gives 1x1 dots.
                                    g.FillRectangle(b, o.X + i * cw, o.Y + j * ch, Math.Max(1, myLineWidth), Math.Max(1, myLineWidth))
                                Next
                            Next
                        End Using
                    Case GoViewGridStyle.Cross
                        ' Each cross arm reaches a quarter of the cell size, capped at 4. A
                        ' 50-wide cell gets arms of 4; an 8-wide cell gets arms of 2.
                        Dim cx As Single = Math.Min(4, cw / 4), cy As Single = Math.Min(4, ch / 4)
                        For i As Integer = i0 To i1
                            For j As Integer = j0 To j1
                                Dim x As Single = o.X + i * cw, y As Single = o.Y + j * ch
                                g.DrawLine(p, x - cx, y, x + cx, y)
                                g.DrawLine(p, x, y - cy, x, y + cy)
                            Next
                        Next
                    ' Every other style draws full lines clipped to the paint area. HorizontalLine
                    ' skips the vertical lines and VerticalLine skips the horizontal ones; any
                    ' other value here draws both.
                    Case Else
                        If myStyle <> GoViewGridStyle.HorizontalLine Then
                            For i As Integer = i0 To i1
                                g.DrawLine(p, o.X + i * cw, area.Y, o.X + i * cw, area.Bottom)
                            Next
                        End If
                        If myStyle <> GoViewGridStyle.VerticalLine Then
                            For j As Integer = j0 To j1
                                g.DrawLine(p, area.X, o.Y + j * ch, area.Right, o.Y + j * ch)
                            Next
                        End If
                End Select
            End Using
        End Sub

        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            ' An unbounded grid reports every point as inside, whatever its Bounds.
            If IsUnbounded Then Return True
            Return MyBase.ContainsPoint(p)
        End Function

        Private myStyle As GoViewGridStyle
        ''' <summary>
        ''' The default 50x50 size is positive, and the CellSize setter rejects non-positive sizes.
        ''' That keeps the divisions in FindNearestGridPoint and Paint from dividing by zero.
        ''' </summary>
        Private myCellSize As SizeF = New SizeF(50, 50)
        Private myOrigin As PointF
        Private myOriginRelative As Boolean = True
        Private myUnboundedSpots As Integer
        ''' <summary>
        ''' One empty colour means "no cell colours" to Paint. The CellColors setter ignores
        ''' Nothing, so Paint can always read the array's bounds.
        ''' </summary>
        Private myCellColors As Color(,) = New Color(0, 0) {{Color.Empty}}
        Private myLineColor As Color = Color.LightGray
        Private myLineWidth As Single = 0
        Private myLineDashStyle As DashStyle = DashStyle.Solid
    End Class

    ''' <summary>A sheet of paper shown behind the document (SheetStyle Home).</summary>
    <Serializable()> _
    Public Class GoSheet
        Inherits GoGroup

        ''' <summary>
        ''' The sheet itself cannot be selected, moved, deleted or copied. The white, gray-edged,
        ''' shadowed paper rectangle becomes its only child.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Selectable = False
            Movable = False
            Deletable = False
            Copyable = False
            myPaper = New GoRectangle()
            myPaper.Selectable = False
            myPaper.Pen = Pens.Gray
            myPaper.Brush = Brushes.White
            myPaper.Shadowed = True
            Add(myPaper)
        End Sub

        Public ReadOnly Property Paper() As GoRectangle
            Get
                Return myPaper
            End Get
        End Property

        ''' <summary>
        ''' Returning False means GoGroup.PickObject skips the sheet and everything inside it, so
        ''' points over the paper fall through to whatever lies beneath.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            Return False
        End Function

        Private myPaper As GoRectangle
    End Class

End Namespace
