' Writes a GoGrid as SVG. GenerateBody finds the area to draw: an unbounded grid's bounds are
' first stretched to a very large rectangle, then cut down to the writer's document bounds plus a
' 100-unit margin. It then writes, in painting order, the shadow, the background fill, a clip-path
' group holding the cell color fills and the style's dots, crosses or lines, and finally the
' border. Each pattern method widens its clip rectangle by one cell on every side, snaps the
' corners to grid points with FindNearestInfiniteGridPoint, and steps by the cell size, writing
' only the points that fall inside the clip rectangle.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml

Namespace GoWeb.Svg
    Friend Class GeneratorGoGrid
        Inherits GoSvgGenerator

        ''' <summary>
        ''' A counter appended to "GoGrid" to build clip-path ids. It is incremented after each use,
        ''' so grids written by the same generator instance get distinct ids (GoGrid0, GoGrid1, …).
        ''' </summary>
        Private myClipID As Integer

        Sub New()
            MyBase.New()
            TransformerType = GetType(GoGrid)
        End Sub

        ''' <summary>
        ''' Inflate(100,100) grows each side by 100. For example, a view (0,0,500,400) becomes
        ''' (-100,-100,700,600). Intersecting a huge unbounded rectangle with that yields a drawable
        ''' size. If the two do not overlap, the result is an empty rectangle.
        ''' </summary>
        Private Function ComputeFiniteBounds(ByVal grid As GoGrid, ByVal infRect As RectangleF, ByVal viewRect As RectangleF) As RectangleF
            ' Bounds should be at least as big as what's visible.
            Dim visible As RectangleF = viewRect
            visible.Inflate(100, 100)

            Dim finiteBounds As RectangleF = infRect
            finiteBounds.Intersect(visible)
            Return finiteBounds
        End Function

        ''' <summary>
        ''' RectangleF is a structure passed ByVal, so stretching rect here never changes
        ''' grid.Bounds. Each mask keeps one edge and pushes the opposite edge out by inf. For
        ''' example, with rect (10,20,100,50) and a match on 274, X becomes 10+100-99990000 and
        ''' Width becomes 99990000, so the right edge stays at 110.
        ''' </summary>
        Private Function ComputeInfiniteBounds(ByVal grid As GoGrid, ByVal rect As RectangleF) As RectangleF
            If grid.IsUnbounded Then
                Dim inf As Single = 99990000.0F ' A large but reasonable number.
                Dim spots As Integer = grid.UnboundedSpots
                If (spots And 274) <> 0 Then
                    rect.X = rect.X + rect.Width - inf
                    rect.Width = inf
                End If
                If (spots And 38) <> 0 Then
                    rect.Y = rect.Y + rect.Height - inf
                    rect.Height = inf
                End If
                ' This grows Width while keeping X, which moves the right edge out. If the 274
                ' test also matched, the rectangle now spans far in both horizontal directions.
                If (spots And 76) <> 0 Then
                    rect.Width = rect.Width + inf
                End If
                If (spots And 152) <> 0 Then
                    rect.Height = rect.Height + inf
                End If
            End If
            Return rect
        End Function

        ''' <summary>
        ''' CellColors is tiled as a repeating pattern across the whole plane, anchored at
        ''' grid.Origin. Cells whose color is Color.Empty are skipped, as are cells that neither
        ''' overlap nor touch clipRect.
        ''' </summary>
        Public Overridable Sub FillGrid(ByVal grid As GoGrid, ByVal clipRect As RectangleF)
            ' assume clipRect is un-inflated rectangle, i.e. document or view bounds
            Dim size As SizeF = grid.CellSize
            Dim cellWidth As Single = size.Width
            Dim cellHeight As Single = size.Height

            ' Generate fill for sq from (L-size.Width, T-size.Height)
            '                       to (R+size.Width, B+size.Height)
            Dim l As Single = clipRect.X - cellWidth
            Dim t As Single = clipRect.Y - cellHeight
            Dim r As Single = clipRect.X + clipRect.Width + cellWidth
            Dim b As Single = clipRect.Y + clipRect.Height + cellHeight

            Dim tl As PointF = FindNearestInfiniteGridPoint(grid, New PointF(l, t), 0, 0)
            Dim br As PointF = FindNearestInfiniteGridPoint(grid, New PointF(r, b), 0, 0)

            Dim cellColors(,) As Color = grid.CellColors
            ' GetUpperBound returns -1 for an empty dimension, so w or h is then 0 and nothing is
            ' written.
            Dim w As Integer = cellColors.GetUpperBound(0) + 1
            Dim h As Integer = cellColors.GetUpperBound(1) + 1
            If w <= 0 OrElse h <= 0 Then
                Return
            End If

            ' Get logical offset of first top-left grid cell.
            Dim logOffX As Integer = CInt(Fix((tl.X - grid.Origin.X) / cellWidth)) Mod w
            Dim logOffY As Integer = CInt(Fix((tl.Y - grid.Origin.Y) / cellHeight)) Mod h
            If logOffX < 0 Then
                logOffX += w
            End If
            If logOffY < 0 Then
                logOffY += h
            End If

            ' The starting column is saved so that every row begins at the same pattern column,
            ' while the row index advances and wraps.
            Dim logXstart As Integer = logOffX
            ' One brush serves every cell. Its color is changed before each write, and it is
            ' disposed after the loops.
            Dim b1 As New SolidBrush(Color.Black) ' reused for all fills

            Dim y As Single = tl.Y

            While y < br.Y
                Dim x As Single = tl.X
                While x < br.X
                    Dim c As Color = cellColors(logOffX, logOffY)
                    If c <> Color.Empty AndAlso x + cellWidth >= clipRect.X AndAlso x <= clipRect.X + clipRect.Width AndAlso y + cellHeight >= clipRect.Y AndAlso y <= clipRect.Y + clipRect.Height Then
                        b1.Color = c
                        WriteRectangle(Nothing, b1, x, y, cellWidth, cellHeight)
                    End If

                    ' next one on the right
                    logOffX += 1
                    If logOffX >= w Then
                        logOffX = 0
                    End If
                    x += cellWidth
                End While
                logOffX = logXstart
                logOffY += 1
                If logOffY >= h Then
                    logOffY = 0
                End If
                y += cellHeight
            End While
            b1.Dispose()
        End Sub

        ''' <summary>
        ''' Floor gives the grid line at or before p. The next line is taken only when it is less
        ''' than half a cell away. For example, with origin 0 and cell 10: x=17 gives 20, x=13 gives
        ''' 10, and a tie at x=15 gives 10. offx and offy shift the origin; every caller in this
        ''' class passes 0.
        ''' </summary>
        Private Function FindNearestInfiniteGridPoint(ByVal grid As GoGrid, ByVal p As PointF, ByVal offx As Single, ByVal offy As Single) As PointF
            ' Return the point of an infinite grid nearest to p
            Dim x As Single = p.X
            Dim y As Single = p.Y
            Dim goriginX As Single = grid.Origin.X + offx
            Dim goriginY As Single = grid.Origin.Y + offy

            Dim size As SizeF = grid.CellSize
            Dim gcellW As Single = size.Width
            Dim gcellH As Single = size.Height

            Dim above As Single = CSng(System.Math.Floor(((x - goriginX) / gcellW))) * gcellW + goriginX
            Dim tempDouble As Single = CSng(System.Math.Floor(((y - goriginY) / gcellH))) * gcellH + goriginY
            Dim rx As Single
            rx = above
            If above + gcellW - x < gcellW / 2 Then
                rx = above + gcellW
            End If
            Dim below As Single
            below = tempDouble
            If tempDouble + gcellH - y < gcellH / 2 Then
                below = tempDouble + gcellH
            End If
            Return New PointF(rx, below)
        End Function
        Public Overrides Sub GenerateBody(ByVal obj As Object)
            Dim grid As GoGrid = CType(obj, GoGrid)
            ' Nothing is written when there is no style, pen or brush and the cell colors are
            ' missing or are a single empty color.
            If grid.Style = GoViewGridStyle.None AndAlso grid.Pen Is Nothing AndAlso grid.Brush Is Nothing Then
                Dim colors(,) As Color = grid.CellColors
                Dim w As Integer = colors.GetUpperBound(0) + 1
                Dim h As Integer = colors.GetUpperBound(1) + 1
                If w <= 0 OrElse h <= 0 OrElse (w = 1 AndAlso h = 1 AndAlso colors(0, 0) = Color.Empty) Then
                    ' Not there. Don't paint anything at all.
                    Return
                End If
            End If

            Dim wtf As GoSvgWriter = CType(Writer, GoSvgWriter)
            Dim viewB As RectangleF = wtf.DocBounds

            Dim b As RectangleF = ComputeInfiniteBounds(grid, grid.Bounds)

            Dim finiteBounds As RectangleF = ComputeFiniteBounds(grid, b, viewB)

            ' The shadow is written only when there is a brush to cast it and a View to supply the
            ' offset and the shadow brush.
            If grid.Shadowed AndAlso Not grid.Brush Is Nothing AndAlso Not View Is Nothing Then
                ' It's ok to put the shadow in before any transforms, because
                ' it is independent of the scale or rotation of the view.

                Dim shOff As SizeF = grid.GetShadowOffset(View)
                Dim dx As Single = shOff.Width
                Dim dy As Single = shOff.Height
                ' With both offsets non-zero, the shadow is an L-shaped polygon covering only the
                ' strips that stick out past the bounds. For example, with bounds (0,0,100,50) and
                ' offset (5,5), the points are (105,5),(105,55),(5,55),(5,50),(100,50),(100,5).
                If shOff.Width <> 0 OrElse shOff.Height <> 0 Then
                    Dim l As Single = finiteBounds.X
                    Dim t As Single = finiteBounds.Y
                    Dim r As Single = finiteBounds.X + finiteBounds.Width
                    Dim bot As Single = finiteBounds.Y + finiteBounds.Height
                    Dim TL As New PointF(l, t)
                    Dim TR As New PointF(r, t)
                    Dim BR As New PointF(r, bot)
                    Dim BL As New PointF(l, bot)
                    Dim stl As New PointF(l + dx, t + dy)
                    Dim str As New PointF(r + dx, t + dy)
                    Dim sbr As New PointF(r + dx, bot + dy)
                    Dim sbl As New PointF(l + dx, bot + dy)
                    Dim shadowBrush As Brush = grid.GetShadowBrush(View)
                    If dx > 0 Then
                        If dy > 0 Then
                            Dim shadowPoints(5) As PointF
                            shadowPoints(0) = str
                            shadowPoints(1) = sbr
                            shadowPoints(2) = sbl
                            shadowPoints(3) = New PointF(l + dx, bot)
                            shadowPoints(4) = BR
                            shadowPoints(5) = New PointF(r, t + dy)
                            WritePolygon(Nothing, shadowBrush, shadowPoints)
                        ElseIf dy < 0 Then
                            Dim shadowPoints(5) As PointF
                            shadowPoints(0) = stl
                            shadowPoints(1) = str
                            shadowPoints(2) = sbr
                            shadowPoints(3) = New PointF(r, bot + dy)
                            shadowPoints(4) = TR
                            shadowPoints(5) = New PointF(l + dx, t)
                            WritePolygon(Nothing, shadowBrush, shadowPoints)
                        Else
                            ' With no vertical offset, the shadow is just a strip dx wide along
                            ' the right edge, starting at TR.X, the right side of the bounds.
                            WriteRectangle(Nothing, shadowBrush, TR.X, TR.Y, dx, finiteBounds.Height)
                        End If
                    ElseIf dx < 0 Then
                        If dy > 0 Then
                            Dim shadowPoints(5) As PointF
                            shadowPoints(0) = sbr
                            shadowPoints(1) = sbl
                            shadowPoints(2) = stl
                            shadowPoints(3) = New PointF(l, t + dy)
                            shadowPoints(4) = BL
                            shadowPoints(5) = New PointF(r + dx, bot)
                            WritePolygon(Nothing, shadowBrush, shadowPoints)
                        ElseIf dy < 0 Then
                            Dim shadowPoints(5) As PointF
                            shadowPoints(0) = sbl
                            shadowPoints(1) = stl
                            shadowPoints(2) = str
                            shadowPoints(3) = New PointF(r + dx, t)
                            shadowPoints(4) = TL
                            shadowPoints(5) = New PointF(l, bot + dy)
                            WritePolygon(Nothing, shadowBrush, shadowPoints)
                        Else
                            ' The strip starts at l+dx and is -dx wide, so it lies entirely to the
                            ' left of the bounds.
                            WriteRectangle(Nothing, shadowBrush, stl.X, stl.Y, -dx, finiteBounds.Height)
                        End If
                    Else
                        If dy > 0 Then
                            ' With no horizontal offset, the shadow is a full-width strip below
                            ' the bounds (dy>0) or above them (dy<0).
                            WriteRectangle(Nothing, shadowBrush, BL.X, BL.Y, finiteBounds.Width, dy)
                        ElseIf dy < 0 Then
                            WriteRectangle(Nothing, shadowBrush, stl.X, stl.Y, finiteBounds.Width, -dy)
                        End If
                    End If
                End If
            End If

            ' Fill entire background
            WriteRectangle(Nothing, grid.Brush, finiteBounds)

            ' finiteBounds was built from viewB plus a margin, so this intersection trims it to
            ' the document bounds. If the result has no area, no clip group, fills or pattern are
            ' written at all, only the background and the border.
            Dim clipBounds As RectangleF = finiteBounds
            clipBounds.Intersect(viewB)

            If clipBounds.Width > 0 AndAlso clipBounds.Height > 0 Then
                WriteStartElement("clipPath")
                ' XmlConvert formats the counter without depending on culture. The id is then
                ' referenced below through url(#id).
                Dim clipID As String = "GoGrid" & XmlConvert.ToString(myClipID)
                myClipID += 1
                WriteAttrVal("id", clipID)
                WriteStartElement("rect")
                WriteAttrVal("x", clipBounds.X)
                WriteAttrVal("y", clipBounds.Y)
                WriteAttrVal("width", clipBounds.Width)
                WriteAttrVal("height", clipBounds.Height)
                WriteEndElement() ' /rect
                WriteEndElement() ' /clipPath

                WriteStartElement("g")
                WriteAttrVal("clip-path", "url(#" & clipID & ")")

                ' Cell fills come before the pattern so that the pattern is painted on top. Both
                ' receive finiteBounds, and the enclosing clip path trims their output to
                ' clipBounds.
                FillGrid(grid, finiteBounds)
                Select Case grid.Style
                    Case GoViewGridStyle.Dot
                        GenerateGridDots(grid, finiteBounds)

                    Case GoViewGridStyle.Cross
                        GenerateGridCrosses(grid, New SizeF(6, 6), finiteBounds)

                    Case GoViewGridStyle.Line, GoViewGridStyle.HorizontalLine, GoViewGridStyle.VerticalLine
                        GenerateGridLines(grid, finiteBounds)
                End Select

                WriteEndElement() ' /g
            End If

            ' The border is written last so that it is painted over the fills and the pattern. It
            ' uses the pen only, with no fill.
            WriteRectangle(grid.Pen, Nothing, finiteBounds)
        End Sub

        ''' <summary>
        ''' All strokes share one group that carries the pen attributes. At each grid point inside
        ''' clipRect, a cross.Height vertical stroke and a cross.Width horizontal stroke are
        ''' centered on the point. A zero dimension skips that stroke. For example, a 6×6 cross at
        ''' (20,30) has its vertical stroke from (20,27) to (20,33).
        ''' </summary>
        Public Overridable Sub GenerateGridCrosses(ByVal grid As GoGrid, ByVal cross As SizeF, ByVal clipRect As RectangleF)
            Dim size As SizeF = grid.CellSize
            Dim cellWidth As Single = size.Width
            Dim cellHeight As Single = size.Height
            Dim lineColor As Color = grid.LineColor
            Dim lineWidth As Single = grid.LineWidth

            ' The pen is built only so its attributes can be written, and it is disposed once the
            ' group is closed.
            Dim p As New Pen(lineColor, lineWidth)

            ' Generate from (L-size.Width, T-size.Height)
            '            to (R+size.Width, B+size.Height)
            Dim l As Single = clipRect.X - cellWidth
            Dim t As Single = clipRect.Y - cellHeight
            Dim r As Single = clipRect.X + clipRect.Width + cellWidth
            Dim b As Single = clipRect.Y + clipRect.Height + cellHeight

            Dim tl As PointF = FindNearestInfiniteGridPoint(grid, New PointF(l, t), 0, 0)
            Dim br As PointF = FindNearestInfiniteGridPoint(grid, New PointF(r, b), 0, 0)

            WriteStartElement("g")
            WriteBrushAttributes(Nothing)
            WritePenAttributes(p)

            Dim x As Single = tl.X

            ' X is the outer loop and Y the inner. Both stop before reaching br, the snapped
            ' corner one cell beyond clipRect.
            While x < br.X
                Dim y As Single = tl.Y

                While y < br.Y
                    If cross.Height > 0 AndAlso x >= clipRect.X AndAlso x <= clipRect.X + clipRect.Width AndAlso y >= clipRect.Y AndAlso y <= clipRect.Y + clipRect.Height Then
                        ' Draw the vertical stroke of the cross.
                        WriteStartElement("line")
                        WriteAttrVal("x1", x)
                        WriteAttrVal("y1", y - cross.Height / 2)
                        WriteAttrVal("x2", x)
                        WriteAttrVal("y2", y + cross.Height / 2)
                        WriteEndElement() ' /line
                    End If
                    If cross.Width > 0 AndAlso x >= clipRect.X AndAlso x <= clipRect.X + clipRect.Width AndAlso y >= clipRect.Y AndAlso y <= clipRect.Y + clipRect.Height Then
                        ' Draw the horizontal stroke of the cross.
                        WriteStartElement("line")
                        WriteAttrVal("x1", x - cross.Width / 2)
                        WriteAttrVal("y1", y)
                        WriteAttrVal("x2", x + cross.Width / 2)
                        WriteAttrVal("y2", y)
                        WriteEndElement() ' /line
                    End If
                    y += cellHeight
                End While
                x += cellWidth
            End While
            WriteEndElement() ' /g
            p.Dispose()
        End Sub

        ''' <summary>
        ''' Each dot is written as a horizontal segment lineWidth long, centered on the grid point.
        ''' If lineWidth is not positive and a View exists, the length becomes 1/DocScale. For
        ''' example, DocScale 2 gives a segment from x-0.25 to x+0.25.
        ''' </summary>
        Public Overridable Sub GenerateGridDots(ByVal grid As GoGrid, ByVal clipRect As RectangleF)
            Dim size As SizeF = grid.CellSize
            Dim cellWidth As Single = size.Width
            Dim cellHeight As Single = size.Height
            Dim lineColor As Color = grid.LineColor
            Dim lineWidth As Single = grid.LineWidth

            Dim p As New Pen(lineColor, lineWidth)

            ' Generate from (L-size.Width, T-size.Height)
            '            to (R+size.Width, B+size.Height)
            Dim l As Single = clipRect.X - cellWidth
            Dim t As Single = clipRect.Y - cellHeight
            Dim r As Single = clipRect.X + clipRect.Width + cellWidth
            Dim b As Single = clipRect.Y + clipRect.Height + cellHeight

            Dim tl As PointF = FindNearestInfiniteGridPoint(grid, New PointF(l, t), 0, 0)
            Dim br As PointF = FindNearestInfiniteGridPoint(grid, New PointF(r, b), 0, 0)

            If lineWidth <= 0 AndAlso Not View Is Nothing Then
                lineWidth = 1 / View.DocScale
            End If
            WriteStartElement("g")
            WriteBrushAttributes(Nothing)
            WritePenAttributes(p)

            Dim x As Single = tl.X

            While x < br.X
                Dim y As Single = tl.Y

                While y < br.Y
                    If x >= clipRect.X AndAlso x <= clipRect.X + clipRect.Width AndAlso y >= clipRect.Y AndAlso y <= clipRect.Y + clipRect.Height Then
                        ' Draw a short horizontal line as the dot.
                        WriteStartElement("line")
                        WriteAttrVal("x1", x - lineWidth / 2)
                        WriteAttrVal("y1", y)
                        WriteAttrVal("x2", x + lineWidth / 2)
                        WriteAttrVal("y2", y)
                        WriteEndElement() ' /line
                    End If
                    y += cellHeight
                End While
                x += cellWidth
            End While
            WriteEndElement() ' /g
            p.Dispose()
        End Sub

        ''' <summary>
        ''' Every line spans exactly the width or height of clipRect. The dash style is copied from
        ''' the grid onto the pen, so it appears in the written pen attributes.
        ''' </summary>
        Public Overridable Sub GenerateGridLines(ByVal grid As GoGrid, ByVal clipRect As RectangleF)
            Dim size As SizeF = grid.CellSize
            Dim cellWidth As Single = size.Width
            Dim cellHeight As Single = size.Height
            Dim lineColor As Color = grid.LineColor
            Dim lineWidth As Single = grid.LineWidth
            Dim lineDash As DashStyle = grid.LineDashStyle

            Dim p As New Pen(lineColor, lineWidth)
            p.DashStyle = lineDash

            ' Generate lines from (L-size.Width, T-size.Height)
            '                 to (R+size.Width, B+size.Height)
            Dim l As Single = clipRect.X - cellWidth
            Dim t As Single = clipRect.Y - cellHeight
            Dim r As Single = clipRect.X + clipRect.Width + cellWidth
            Dim b As Single = clipRect.Y + clipRect.Height + cellHeight
            Dim tl As PointF = FindNearestInfiniteGridPoint(grid, New PointF(l, t), 0, 0)
            Dim br As PointF = FindNearestInfiniteGridPoint(grid, New PointF(r, b), 0, 0)

            WriteStartElement("g")
            WriteBrushAttributes(Nothing)
            WritePenAttributes(p)
            ' Vertical lines are written for every style except HorizontalLine, and horizontal
            ' lines for every style except VerticalLine. The Line style therefore gets both.
            If grid.Style <> GoViewGridStyle.HorizontalLine Then
                Dim x As Single
                x = tl.X
                While x < br.X
                    ' Only grid positions inside clipRect, edges included, produce a line. The
                    ' snapped starting points extend one cell beyond clipRect on each side.
                    If x >= clipRect.X AndAlso x <= clipRect.X + clipRect.Width Then
                        WriteStartElement("line")
                        WriteAttrVal("x1", x)
                        WriteAttrVal("y1", clipRect.Y)
                        WriteAttrVal("x2", x)
                        WriteAttrVal("y2", clipRect.Y + clipRect.Height)
                        WriteEndElement() '/line
                    End If
                    x += cellWidth
                End While
            End If

            If grid.Style <> GoViewGridStyle.VerticalLine Then
                Dim y As Single
                y = tl.Y
                While y < br.Y
                    If y >= clipRect.Y AndAlso y <= clipRect.Y + clipRect.Height Then
                        WriteStartElement("line")
                        WriteAttrVal("x1", clipRect.X)
                        WriteAttrVal("y1", y)
                        WriteAttrVal("x2", clipRect.X + clipRect.Width)
                        WriteAttrVal("y2", y)
                        WriteEndElement() ' /line
                    End If
                    y += cellHeight
                End While
            End If

            WriteEndElement() ' /g
            p.Dispose()
        End Sub

    End Class
End Namespace
