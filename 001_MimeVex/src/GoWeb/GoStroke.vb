Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>
    ''' A line through a list of points, drawn straight or as cubic bezier segments, with optional
    ''' arrowheads at either end. The brush fills the arrowheads.
    ''' </summary>
    <Serializable()> _
    Public Class GoStroke
        Inherits GoShape

        ''' <summary>
        ''' Sub-hint codes passed to Changed for each kind of edit, and matched again in ChangeValue
        ''' to replay that edit on undo or redo.
        ''' </summary>
        Public Const ChangedAllPoints As Integer = 1301
        Public Const ChangedStyle As Integer = 1302
        Public Const ChangedArrow As Integer = 1303
        Public Const ChangedHighlight As Integer = 1304
        Public Const ChangedPickMargin As Integer = 1305

        ''' <summary>
        ''' The black brush fills any filled arrowhead. Resizable is turned off, although a new
        ''' Bounds size still scales the points when set in code.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Brush = Brushes.Black
            Resizable = False
        End Sub

#Region " Points "

        Public ReadOnly Property PointsCount() As Integer
            Get
                Return myPointsCount
            End Get
        End Property

        Public Function GetPoint(ByVal i As Integer) As PointF
            ' Unlike RemovePoint, an index out of range throws rather than being ignored.
            If i < 0 OrElse i >= myPointsCount Then Throw New ArgumentOutOfRangeException("i")
            Return myPoints(i)
        End Function

        Public Function GetPoints() As PointF()
            ' Copies only the first myPointsCount entries into a new array, so callers can change
            ' the result without touching the stroke.
            Dim a(myPointsCount - 1) As PointF
            Array.Copy(myPoints, a, myPointsCount)
            Return a
        End Function

        Public Sub SetPoints(ByVal pts As PointF())
            ' The old points are captured before replacement so the change record can hold both
            ' states.
            Dim old As PointF() = GetPoints()
            ' Nothing is treated as an empty list, which leaves the stroke with zero points.
            If pts Is Nothing Then pts = New PointF() {}
            ' Cloning keeps the stroke's points independent of the caller's array.
            myPoints = CType(pts.Clone(), PointF())
            myPointsCount = pts.Length
            PointsChanged(old)
        End Sub

        Public Function AddPoint(ByVal p As PointF) As Integer
            InsertPoint(myPointsCount, p)
            ' After InsertPoint at the end, the new point is the last one, so its index is count
            ' minus one.
            Return myPointsCount - 1
        End Function

        Public Sub InsertPoint(ByVal i As Integer, ByVal p As PointF)
            ' Out-of-range indexes are clamped instead of rejected. With 3 points, i = -2 inserts
            ' at 0 and i = 9 appends at 3.
            If i < 0 Then i = 0
            If i > myPointsCount Then i = myPointsCount
            Dim old As PointF() = GetPoints()
            Dim a(myPointsCount) As PointF
            ' Builds a one-longer array: items before i, then p, then the rest shifted up by one.
            ' Inserting X at 1 into A,B,C gives A,X,B,C.
            Array.Copy(myPoints, a, i)
            a(i) = p
            Array.Copy(myPoints, i, a, i + 1, myPointsCount - i)
            myPoints = a
            myPointsCount += 1
            PointsChanged(old)
        End Sub

        Public Sub RemovePoint(ByVal i As Integer)
            ' An invalid index is silently ignored.
            If i < 0 OrElse i >= myPointsCount Then Return
            Dim old As PointF() = GetPoints()
            ' Sized count-1. Removing the only point declares a(-1), an empty array.
            Dim a(myPointsCount - 2) As PointF
            Array.Copy(myPoints, a, i)
            Array.Copy(myPoints, i + 1, a, i, myPointsCount - i - 1)
            myPoints = a
            myPointsCount -= 1
            PointsChanged(old)
        End Sub

        Private Sub PointsChanged(ByVal old As PointF())
            ' Drops the cached path so the next GetPath rebuilds it from the new points.
            ResetPath()
            ' Records the full old and new point arrays, which ChangeValue passes back to
            ' SetPoints on undo or redo.
            Changed(ChangedAllPoints, 0, old, NullRect, 0, GetPoints(), NullRect)
            Dim r As RectangleF = ComputeBounds()
            If r <> MyBase.Bounds Then
                ' The flag tells the Bounds setter that the points already define this rectangle,
                ' so they must not be moved or scaled again.
                myMovingPoints = True
                Try
                    MyBase.Bounds = r
                Finally
                    myMovingPoints = False
                End Try
            End If
        End Sub

        Protected Overrides Function ComputeBounds() As RectangleF
            ' With no points, the base class decides the bounds.
            If myPointsCount = 0 Then Return MyBase.ComputeBounds()
            ' Takes the min/max box of the points. (10,20) and (40,5) give x=10, y=5, width 30,
            ' height 15. Curve control points are included as they stand.
            Dim x1 As Single = myPoints(0).X, y1 As Single = myPoints(0).Y, x2 As Single = x1, y2 As Single = y1
            For i As Integer = 1 To myPointsCount - 1
                Dim p As PointF = myPoints(i)
                x1 = Math.Min(x1, p.X) : y1 = Math.Min(y1, p.Y)
                x2 = Math.Max(x2, p.X) : y2 = Math.Max(y2, p.Y)
            Next
            Return New RectangleF(x1, y1, x2 - x1, y2 - y1)
        End Function

        ''' <summary>Moving the stroke moves its points; a new size scales them.</summary>
        Public Overrides Property Bounds() As RectangleF
            Get
                Return MyBase.Bounds
            End Get
            Set(ByVal value As RectangleF)
                ' Setting the rectangle it already has does nothing at all.
                Dim old As RectangleF = MyBase.Bounds
                If old = value Then Return
                ' Maps every point from the old rectangle into the new one. Old (0,0,10,10) to new
                ' (5,5,20,20) gives sx = 2, and point (10,10) becomes (25,25).
                If Not myMovingPoints AndAlso myPointsCount > 0 Then
                    ' A zero old width or height keeps scale 1 on that axis, so a flat line is
                    ' only translated there and never divided by zero.
                    Dim sx As Single = If(old.Width > 0, value.Width / old.Width, 1)
                    Dim sy As Single = If(old.Height > 0, value.Height / old.Height, 1)
                    For i As Integer = 0 To myPointsCount - 1
                        Dim p As PointF = myPoints(i)
                        myPoints(i) = New PointF(value.X + (p.X - old.X) * sx, value.Y + (p.Y - old.Y) * sy)
                    Next
                    ' The points moved, so the cached path is stale.
                    ResetPath()
                End If
                MyBase.Bounds = value
            End Set
        End Property

#End Region

#Region " Style and arrowheads "

        Public Property Style() As GoStrokeStyle
            Get
                Return myStyle
            End Get
            Set(ByVal value As GoStrokeStyle)
                Dim old As GoStrokeStyle = myStyle
                ' Only a real change resets the path and is recorded. The enum travels as
                ' integers, read back with GetInt.
                If old <> value Then
                    myStyle = value
                    ResetPath()
                    Changed(ChangedStyle, CInt(old), Nothing, NullRect, CInt(value), Nothing, NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The field is passed ByRef, so one helper can change whichever Boolean arrow field the
        ''' caller names.
        ''' </summary>
        Private Sub SetArrow(ByRef field As Boolean, ByVal value As Boolean)
            If field <> value Then
                ' The whole arrow state is recorded before and after, so one undo restores all six
                ' settings together.
                Dim old As Object() = ArrowState()
                field = value
                Changed(ChangedArrow, 0, old, NullRect, 0, ArrowState(), NullRect)
            End If
        End Sub

        Private Function ArrowState() As Object()
            ' The order here is the index order ChangeValue reads back: 0 FromArrow through 5
            ' ToArrowStyle.
            Return New Object() {myFromArrow, myToArrow, myFromArrowFilled, myToArrowFilled, myFromArrowStyle, myToArrowStyle}
        End Function

        Public Property FromArrow() As Boolean
            Get
                Return myFromArrow
            End Get
            Set(ByVal value As Boolean)
                SetArrow(myFromArrow, value)
            End Set
        End Property

        Public Property ToArrow() As Boolean
            Get
                Return myToArrow
            End Get
            Set(ByVal value As Boolean)
                SetArrow(myToArrow, value)
            End Set
        End Property

        Public Property FromArrowFilled() As Boolean
            Get
                Return myFromArrowFilled
            End Get
            Set(ByVal value As Boolean)
                SetArrow(myFromArrowFilled, value)
            End Set
        End Property

        Public Property ToArrowFilled() As Boolean
            Get
                Return myToArrowFilled
            End Get
            Set(ByVal value As Boolean)
                SetArrow(myToArrowFilled, value)
            End Set
        End Property

        Public Property FromArrowStyle() As GoStrokeArrowheadStyle
            Get
                Return myFromArrowStyle
            End Get
            Set(ByVal value As GoStrokeArrowheadStyle)
                If myFromArrowStyle <> value Then
                    Dim old As Object() = ArrowState()
                    myFromArrowStyle = value
                    Changed(ChangedArrow, 0, old, NullRect, 0, ArrowState(), NullRect)
                End If
            End Set
        End Property

        Public Property ToArrowStyle() As GoStrokeArrowheadStyle
            Get
                Return myToArrowStyle
            End Get
            Set(ByVal value As GoStrokeArrowheadStyle)
                If myToArrowStyle <> value Then
                    Dim old As Object() = ArrowState()
                    myToArrowStyle = value
                    Changed(ChangedArrow, 0, old, NullRect, 0, ArrowState(), NullRect)
                End If
            End Set
        End Property

        ''' <summary>The point the from-arrowhead points away from: the second point.</summary>
        Public ReadOnly Property FromArrowAnchorPoint() As PointF
            Get
                ' Needs at least two points; otherwise GetPoint throws.
                Return GetPoint(1)
            End Get
        End Property

        Public ReadOnly Property FromArrowEndPoint() As PointF
            Get
                Return GetPoint(0)
            End Get
        End Property

        Public ReadOnly Property ToArrowAnchorPoint() As PointF
            Get
                ' The second-to-last point. Like the other anchor and end properties, it throws
                ' when there are fewer than two points.
                Return GetPoint(myPointsCount - 2)
            End Get
        End Property

        Public ReadOnly Property ToArrowEndPoint() As PointF
            Get
                Return GetPoint(myPointsCount - 1)
            End Get
        End Property

        Public Function GetArrowheadPointsCount(ByVal atEnd As Boolean) As Integer
            ' Four points for either end, matching the four slots CalculateArrowhead fills; atEnd
            ' makes no difference.
            Return 4
        End Function

        ''' <summary>
        ''' Fills poly with the arrowhead at endPoint pointing away from anchor: the tip, one wing,
        ''' the point on the shaft, the other wing.
        ''' </summary>
        Public Sub CalculateArrowhead(ByVal anchor As PointF, ByVal endPoint As PointF, ByVal atEnd As Boolean, ByVal poly As PointF())
            ' poly must have at least four elements. Length sets how far back the wings sit, shaft
            ' sets where the notch meets the line, and width is the distance between the wing
            ' tips.
            Dim length As Single = myArrowLength, shaft As Single = myArrowShaftLength, width As Single = myArrowWidth
            Dim dx As Double = endPoint.X - anchor.X, dy As Double = endPoint.Y - anchor.Y
            Dim d As Double = Math.Sqrt(dx * dx + dy * dy)
            ' When anchor and end coincide there is no direction, so +X is used instead of
            ' dividing by zero.
            If d = 0 Then
                dx = 1 : dy = 0
            Else
                dx /= d : dy /= d
            End If
            ' (nx, ny) is the unit direction rotated a quarter turn, used to spread the wings
            ' sideways.
            Dim nx As Double = -dy, ny As Double = dx
            poly(0) = endPoint
            ' With anchor (0,0), end (100,0) and the defaults 10/8/8, the result is tip (100,0),
            ' wings (90,4) and (90,-4), and notch (92,0).
            poly(1) = New PointF(CSng(endPoint.X - dx * length + nx * width / 2), CSng(endPoint.Y - dy * length + ny * width / 2))
            poly(2) = New PointF(CSng(endPoint.X - dx * shaft), CSng(endPoint.Y - dy * shaft))
            poly(3) = New PointF(CSng(endPoint.X - dx * length - nx * width / 2), CSng(endPoint.Y - dy * length - ny * width / 2))
        End Sub

        Public Property Highlight() As Boolean
            Get
                Return myHighlight
            End Get
            Set(ByVal value As Boolean)
                If myHighlight <> value Then
                    myHighlight = value
                    ' A changed Boolean's old value is always the opposite of the new one, so Not
                    ' value is recorded as the old state.
                    Changed(ChangedHighlight, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        Public Property HighlightPen() As Pen
            Get
                ' With no pen info set, there is no highlight pen, and Paint skips the highlight
                ' pass.
                If myHighlightPenInfo Is Nothing Then Return Nothing
                Return myHighlightPenInfo.GetPen()
            End Get
            Set(ByVal value As Pen)
                ' The pen is kept as pen info from GetPenInfo, and the getter rebuilds a Pen from
                ' it. This change is not recorded through Changed.
                myHighlightPenInfo = GetPenInfo(value)
            End Set
        End Property

        Public Property PickMargin() As Single
            Get
                Return myPickMargin
            End Get
            Set(ByVal value As Single)
                Dim old As Single = myPickMargin
                ' Negative margins are ignored.
                If old <> value AndAlso value >= 0 Then
                    myPickMargin = value
                    ' The single values are sent through the rectangle slots via MakeRect, and
                    ' ChangeValue reads them back with GetFloat.
                    Changed(ChangedPickMargin, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                End If
            End Set
        End Property

#End Region

#Region " Path, painting, picking "

        Public Overrides Function MakePath() As GraphicsPath
            Dim path As New GraphicsPath()
            ' Fewer than two points give an empty path.
            If myPointsCount < 2 Then Return path
            Dim pts As PointF() = GetPoints()
            ' AddBeziers needs 1 + 3k points, such as 4, 7 or 10. Any other count in Bezier style,
            ' such as 5, is drawn as straight lines.
            If myStyle = GoStrokeStyle.Bezier AndAlso myPointsCount >= 4 AndAlso (myPointsCount - 1) Mod 3 = 0 Then
                path.AddBeziers(pts)
            Else
                path.AddLines(pts)
            End If
            Return path
        End Function

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            ' Nothing is painted for fewer than two points, arrowheads included.
            If myPointsCount < 2 Then Return
            Dim path As GraphicsPath = GetPath()
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                ' The shadow transforms a clone so the cached path keeps its position. The shadow
                ' pen is at least 1 wide.
                Dim sp As GraphicsPath = CType(path.Clone(), GraphicsPath)
                Dim m As New Matrix()
                m.Translate(s.Width, s.Height)
                sp.Transform(m)
                DrawPath(g, view, GetShadowPen(view, Math.Max(1, InternalPenWidth)), Nothing, sp)
            End If
            ' Paint order runs from bottom to top: shadow, highlight, main line, then both
            ' arrowheads.
            If myHighlight AndAlso myHighlightPenInfo IsNot Nothing Then DrawPath(g, view, HighlightPen, Nothing, path)
            Dim pen As Pen = Me.Pen
            DrawPath(g, view, pen, Nothing, path)
            PaintArrowhead(g, view, False)
            PaintArrowhead(g, view, True)
        End Sub

        Private Sub PaintArrowhead(ByVal g As Graphics, ByVal view As GoView, ByVal atEnd As Boolean)
            If Not If(atEnd, myToArrow, myFromArrow) OrElse myPointsCount < 2 Then Return
            Dim poly(GetArrowheadPointsCount(atEnd) - 1) As PointF
            If atEnd Then
                CalculateArrowhead(ToArrowAnchorPoint, ToArrowEndPoint, True, poly)
            Else
                CalculateArrowhead(FromArrowAnchorPoint, FromArrowEndPoint, False, poly)
            End If
            Dim pen As Pen = Nothing
            ' Arrowheads are outlined with a 1-wide pen in the stroke's color, whatever the
            ' stroke's own width. With no stroke pen there is no outline.
            If Me.Pen IsNot Nothing Then pen = New Pen(Me.Pen.Color, 1)
            ' Only a filled arrowhead uses the stroke's Brush.
            Dim brush As Brush = If(If(atEnd, myToArrowFilled, myFromArrowFilled), Me.Brush, Nothing)
            Select Case If(atEnd, myToArrowStyle, myFromArrowStyle)
                Case GoStrokeArrowheadStyle.Circle
                    ' The circle is centred between the tip and the notch point, and its diameter
                    ' is their distance. With the defaults that is 8.
                    Dim cx As Single = (poly(0).X + poly(2).X) / 2, cy As Single = (poly(0).Y + poly(2).Y) / 2
                    Dim w As Single = CSng(Math.Sqrt((poly(0).X - poly(2).X) ^ 2 + (poly(0).Y - poly(2).Y) ^ 2))
                    DrawEllipse(g, view, pen, brush, cx - w / 2, cy - w / 2, w, w)
                Case GoStrokeArrowheadStyle.Cross
                    ' The cross is a single line between the two wing points.
                    DrawLine(g, view, pen, poly(1).X, poly(1).Y, poly(3).X, poly(3).Y)
                Case Else
                    ' The default shape fills the four-point polygon first, then outlines it.
                    If brush IsNot Nothing Then g.FillPolygon(brush, poly)
                    If pen IsNot Nothing Then g.DrawPolygon(pen, poly)
            End Select
        End Sub

        Public Overrides Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
            ' Arrowheads can reach beyond the points' box, so the paint area grows by the larger
            ' arrow dimension, 10 by default.
            Dim m As Single = Math.Max(myArrowLength, myArrowWidth)
            InflateRect(rect, m, m)
            Return MyBase.ExpandPaintBounds(rect, view)
        End Function

        ''' <summary>True within half the pen width plus PickMargin of a segment.</summary>
        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            If myPointsCount < 2 Then Return False
            ' The hit tolerance is half the line width plus the margin. A 2-wide pen with margin 3
            ' gives 4.
            Dim fuzz As Single = InternalPenWidth / 2 + myPickMargin
            Dim pts As PointF()
            If myStyle = GoStrokeStyle.Bezier AndAlso myPointsCount >= 4 Then
                ' Flattening works on a clone so the cached path keeps its curves. The flattened
                ' points approximate the curve as short segments.
                Dim path As GraphicsPath = CType(GetPath().Clone(), GraphicsPath)
                path.Flatten()
                pts = path.PathPoints
            Else
                pts = GetPoints()
            End If
            ' Checks each segment and stops at the first within tolerance. Comparing squared
            ' distances avoids a square root.
            For i As Integer = 0 To pts.Length - 2
                Dim q As PointF
                NearestPointOnLine(pts(i), pts(i + 1), p, q)
                Dim dx As Single = q.X - p.X, dy As Single = q.Y - p.Y
                If dx * dx + dy * dy <= fuzz * fuzz Then Return True
            Next
            Return False
        End Function

        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            ' undo chooses whether the recorded old or new value is applied. Each value goes back
            ' through the public setter, which skips values already in place.
            Select Case e.SubHint
                Case ChangedAllPoints
                    SetPoints(CType(e.GetValue(undo), PointF()))
                Case ChangedStyle
                    Style = CType(e.GetInt(undo), GoStrokeStyle)
                Case ChangedArrow
                    ' The array indexes follow the order built in ArrowState.
                    Dim a As Object() = CType(e.GetValue(undo), Object())
                    FromArrow = CBool(a(0))
                    ToArrow = CBool(a(1))
                    FromArrowFilled = CBool(a(2))
                    ToArrowFilled = CBool(a(3))
                    FromArrowStyle = CType(a(4), GoStrokeArrowheadStyle)
                    ToArrowStyle = CType(a(5), GoStrokeArrowheadStyle)
                Case ChangedHighlight
                    Highlight = CBool(e.GetValue(undo))
                Case ChangedPickMargin
                    PickMargin = e.GetFloat(undo)
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' If this object was already copied in this operation, that copy is reused, so shared
            ' references produce one copy.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim c As GoStroke = CType(MyBase.CopyObject(env), GoStroke)
            ' The copy gets its own point array instead of sharing the original's.
            c.myPoints = CType(myPoints.Clone(), PointF())
            Return c
        End Function

#End Region

#Region " Geometry "

        ''' <summary>
        ''' The point of segment a-b nearest p; False when it is an end point rather than inside.
        ''' </summary>
        Public Shared Function NearestPointOnLine(ByVal a As PointF, ByVal b As PointF, ByVal p As PointF, ByRef result As PointF) As Boolean
            ' t is the projection of p onto a-b as a fraction of its length. For a=(0,0),
            ' b=(10,0), p=(4,3), t = 0.4, giving (4,0) and True.
            Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
            Dim len2 As Double = dx * dx + dy * dy
            ' A zero-length segment has no direction, so its single point is the answer.
            If len2 = 0 Then
                result = a
                Return False
            End If
            Dim t As Double = ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len2
            ' Projections before a or past b clamp to that end and return False. For example,
            ' p=(-2,5) gives t<0 and returns a.
            If t <= 0 Then
                result = a
                Return False
            ElseIf t >= 1 Then
                result = b
                Return False
            End If
            result = New PointF(CSng(a.X + t * dx), CSng(a.Y + t * dy))
            Return True
        End Function

        ''' <summary>
        ''' Where segment a-b meets the line through p and q; False when they do not meet within a-b.
        ''' </summary>
        Public Shared Function NearestIntersectionOnLine(ByVal a As PointF, ByVal b As PointF, ByVal p As PointF, ByVal q As PointF, ByRef result As PointF) As Boolean
            Dim d1x As Double = b.X - a.X, d1y As Double = b.Y - a.Y
            Dim d2x As Double = q.X - p.X, d2y As Double = q.Y - p.Y
            ' The 2D cross product of the two directions. Near zero, the lines are parallel, so
            ' the nearest point on a-b is used and False is returned.
            Dim den As Double = d1x * d2y - d1y * d2x
            If Math.Abs(den) < 0.000001 Then
                NearestPointOnLine(a, b, p, result)
                Return False
            End If
            ' t places the meeting point along a-b. For a=(0,0), b=(10,0) and the vertical line
            ' through (5,-5) and (5,5), den = 100 and t = 0.5, giving (5,0).
            Dim t As Double = ((p.X - a.X) * d2y - (p.Y - a.Y) * d2x) / den
            result = New PointF(CSng(a.X + t * d1x), CSng(a.Y + t * d1y))
            ' result is set even when t falls outside [0,1]; only the return value reports that.
            Return t >= 0 AndAlso t <= 1
        End Function

        ''' <summary>The direction of (dx, dy) in degrees in [0, 360), from +X toward +Y.</summary>
        Public Shared Function GetAngle(ByVal dx As Single, ByVal dy As Single) As Single
            ' The zero vector has no direction, so it reports 0.
            If dx = 0 AndAlso dy = 0 Then Return 0
            Dim a As Double = Math.Atan2(dy, dx) * 180 / Math.PI
            ' Atan2 gives (-180,180]. Straight down, (0,-1), is -90 and becomes 270; (-1,0) is
            ' 180.
            If a < 0 Then a += 360
            ' Covers a tiny negative angle that rounds to exactly 360 after the addition.
            If a >= 360 Then a -= 360
            Return CSng(a)
        End Function

#End Region

        ''' <summary>
        ''' Every edit replaces this array with one whose length equals myPointsCount.
        ''' </summary>
        Private myPoints As PointF() = New PointF() {}
        Private myPointsCount As Integer
        ''' <summary>
        ''' A transient flag, set only while PointsChanged assigns the base Bounds.
        ''' </summary>
        <NonSerialized()> _
        Private myMovingPoints As Boolean
        Private myStyle As GoStrokeStyle
        Private myFromArrow As Boolean
        Private myToArrow As Boolean
        ''' <summary>
        ''' New arrowheads start filled, but are only drawn once FromArrow or ToArrow is set.
        ''' </summary>
        Private myFromArrowFilled As Boolean = True
        Private myToArrowFilled As Boolean = True
        Private myFromArrowStyle As GoStrokeArrowheadStyle
        Private myToArrowStyle As GoStrokeArrowheadStyle
        ''' <summary>
        ''' Arrowhead dimensions in the stroke's coordinates: wing setback, notch setback and full
        ''' width between the wings.
        ''' </summary>
        Private myArrowLength As Single = 10
        Private myArrowShaftLength As Single = 8
        Private myArrowWidth As Single = 8
        Private myHighlight As Boolean
        Private myHighlightPenInfo As GoShape.GoPenInfo
        ''' <summary>
        ''' Extra hit-test distance beyond half the pen width.
        ''' </summary>
        Private myPickMargin As Single = 3
    End Class

End Namespace
