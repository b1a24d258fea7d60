' Draws a graduated scale along an elliptical arc inside the object's bounds, running from
' StartAngle through SweepAngle degrees, and maps values to and from points on that arc.
' GetPointForValue turns a value into an angle and then into a point on the ellipse. Tick ends,
' label centres and the two extra selection handles are all built from that point, offset along
' the line through Center. GetValueAtPoint and IntersectionWithLine go the other way, turning a
' point's angle about Center back into a value, with Minimum or Maximum outside the sweep.
' Dragging the extra handles rewrites StartAngle or SweepAngle, whose setters reset the cached
' path and record the change so ChangeValue can undo or redo it.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports BC_PointF = System.Drawing.PointF
Imports BC_RectangleF = System.Drawing.RectangleF
Imports BC_SizeF = System.Drawing.SizeF
Imports BC_SolidBrush = System.Drawing.SolidBrush
Imports BC_Color = System.Drawing.Color

Namespace GoWeb.Instruments

    <Serializable()>
    Public Class GraduatedScaleElliptical
        Inherits GraduatedScale

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Sub AddSelectionHandles(ByVal sel As GoSelection, ByVal selectedObj As GoObject)
            Dim h As IGoHandle
            Dim handle As GoHandle

            ' The base handles are added before the reshape checks, so they appear even when the
            ' angle handles below do not.
            MyBase.AddSelectionHandles(sel, selectedObj)

            Dim view As GoView = sel.View
            ' A selection with no view does not block reshaping; only an existing view can refuse
            ' it.
            Dim viewCanReshape As Boolean = view Is Nothing OrElse view.CanReshapeObjects()
            If Not (CanReshape()) Then Exit Sub

            If viewCanReshape Then
                ' Handle ids 8192 and 8193 mark the minimum and maximum ends of the arc. DoResize
                ' recognises these ids and turns a drag of either handle into a new StartAngle or
                ' SweepAngle.
                h = sel.CreateResizeHandle(Me, selectedObj, GetPointForValue(Me.Minimum), 8192, True)
                handle = TryCast(h.GoObject, GoHandle)
                If handle IsNot Nothing Then
                    handle.Style = GoHandleStyle.Diamond
                    handle.Brush = New BC_SolidBrush(BC_Color.Yellow)
                    Dim r As BC_RectangleF = handle.Bounds
                    ' The diamond is grown slightly so the end handles stand out from the ordinary
                    ' resize handles.
                    InflateRect(r, 1, 1)
                    handle.Bounds = r
                End If
                h = sel.CreateResizeHandle(Me, selectedObj, GetPointForValue(Me.Maximum), 8193, True)
                handle = TryCast(h.GoObject, GoHandle)
                If handle IsNot Nothing Then
                    handle.Style = GoHandleStyle.Diamond
                    handle.Brush = New BC_SolidBrush(BC_Color.Yellow)
                    Dim r As BC_RectangleF = handle.Bounds
                    InflateRect(r, 1, 1)
                    handle.Bounds = r
                End If
            End If
        End Sub

        ''' <summary>
        ''' Undo and redo arrive here with the sub-hints that the StartAngle and SweepAngle setters
        ''' pass to Changed. e.GetFloat reads back the old or new angle according to undo, and
        ''' assigning it goes through the normalising setters again.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case ChangedStartAngle
                    Me.StartAngle = e.GetFloat(undo)

                Case ChangedSweepAngle
                    Me.SweepAngle = e.GetFloat(undo)

                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        Protected Overrides Sub ComputePath(ByVal path As System.Drawing.Drawing2D.GraphicsPath)
            Dim r As BC_RectangleF = Bounds
            path.AddArc(r, StartAngle, SweepAngle)
        End Sub

        ''' <summary>
        ''' Hit-tests a band around the arc, widened by twice the tick length on each side so that
        ''' points on the ticks count. The outward side is TickLengthLeft for a positive sweep and
        ''' TickLengthRight for a negative one, matching GetTickEnds.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As BC_PointF) As Boolean
            Dim r As BC_RectangleF = Bounds
            If SweepAngle < 0 Then
                ' When the bounds are narrower than twice the inward tick length, an inner arc
                ' would collapse. A pie-like shape (arc plus a line to Center) is tested instead.
                If r.Width < TickLengthLeft * 2 OrElse r.Height < TickLengthLeft * 2 Then
                    InflateRect(r, TickLengthRight * 2, TickLengthRight * 2)
                    Dim cp As New GraphicsPath()
                    cp.AddArc(r, StartAngle, SweepAngle)
                    cp.AddLine(cp.GetLastPoint(), Center)
                    Dim found As Boolean = cp.IsVisible(p)
                    cp.Dispose()
                    Return found
                End If
            Else
                If r.Width < TickLengthRight * 2 OrElse r.Height < TickLengthRight * 2 Then
                    InflateRect(r, TickLengthLeft * 2, TickLengthLeft * 2)
                    Dim cp As New GraphicsPath()
                    cp.AddArc(r, StartAngle, SweepAngle)
                    cp.AddLine(cp.GetLastPoint(), Center)
                    Dim found As Boolean = cp.IsVisible(p)
                    cp.Dispose()
                    Return found
                End If
            End If

            Dim path As New GraphicsPath()
            If SweepAngle > 0 Then
                InflateRect(r, TickLengthLeft * 2, TickLengthLeft * 2)
            Else
                InflateRect(r, TickLengthRight * 2, TickLengthRight * 2)
            End If
            path.AddArc(r, StartAngle, SweepAngle)
            r = Bounds
            If SweepAngle > 0 Then
                ' Shrinks the bounds by the inward tick length to get the inner edge. It is
                ' clamped to at least 1×1 so the inner arc stays a valid rectangle.
                InflateRect(r, (-TickLengthRight) * 2, (-TickLengthRight) * 2)
            Else
                InflateRect(r, (-TickLengthLeft) * 2, (-TickLengthLeft) * 2)
            End If
            If r.Width <= 0 Then r.Width = 1
            If r.Height <= 0 Then r.Height = 1
            ' The inner arc is traced backwards from the sweep's end, so the two arcs join into
            ' one closed band rather than crossing.
            path.AddArc(r, StartAngle + SweepAngle, -SweepAngle)

            Dim ret As Boolean = path.IsVisible(p)
            path.Dispose()
            Return ret
        End Function

        Public Overrides Sub DoResize(ByVal view As GoView, ByVal origRect As BC_RectangleF, ByVal newPoint As BC_PointF, ByVal whichHandle As Integer, _
                                            ByVal evttype As GoInputState, ByVal min As BC_SizeF, ByVal max As BC_SizeF)
            ' Drags of the arc-end handles are applied only on every move if ResizesRealtime is
            ' set, otherwise only when the drag finishes or the input state is 0. Any other
            ' handle, or a move while the drag is still in progress, falls through to the base
            ' resize.
            If whichHandle >= 8192 AndAlso (Me.ResizesRealtime OrElse evttype = GoInputState.Finish OrElse CInt(evttype) = 0) Then
                If whichHandle = 8192 Then
                    StartAngle = GoStroke.GetAngle(newPoint.X - Center.X, newPoint.Y - Center.Y)
                Else
                    Dim turn As Single = GoStroke.GetAngle(newPoint.X - Center.X, newPoint.Y - Center.Y)
                    ' Keeps the sweep direction when the angle wraps. For example, with StartAngle
                    ' 90 and a positive sweep, dragging the end to 45° gives -45, which becomes
                    ' 315.
                    Dim sweep As Single = turn - StartAngle
                    If SweepAngle < 0 AndAlso sweep > 0 Then
                        sweep -= 360
                    ElseIf SweepAngle > 0 AndAlso sweep < 0 Then
                        sweep += 360
                    End If
                    SweepAngle = sweep
                End If
            Else
                MyBase.DoResize(view, origRect, newPoint, whichHandle, evttype, min, max)
            End If
        End Sub

        ''' <summary>
        ''' The label sits on the line from Center through the value's point, beyond the tick by
        ''' 2×tick length plus LabelDistance. For example, tick 5 and LabelDistance 4 give 14.
        ''' Positive offsets point away from Center; drawLeft is outward for a positive sweep and
        ''' inward for a negative one.
        ''' </summary>
        Public Overrides Function GetLabelCenter(ByVal val As Double, ByVal drawLeft As Boolean) As BC_PointF
            Dim idist As Single
            Dim p1 As BC_PointF = GetPointForValue(val)
            Dim center As BC_PointF = Me.Center
            Dim dist As New BC_PointF()

            If drawLeft Then
                idist = Me.TickLengthLeft
            Else
                idist = -Me.TickLengthRight
            End If
            idist *= Math.Sign(SweepAngle)
            If idist <> 0 Then
                idist = idist * 2 + Math.Sign(idist) * LabelDistance
            Else
                ' With no tick on that side, the label is offset by LabelDistance alone, keeping
                ' the requested side.
                idist = If(drawLeft, 1, -1) * LabelDistance
            End If
            If p1.X = center.X Then
                dist.X = p1.X
                dist.Y = Math.Sign(p1.Y - center.Y) * idist + p1.Y
            ElseIf p1.Y = center.Y Then
                dist.X = Math.Sign(p1.X - center.X) * idist + p1.X
                dist.Y = p1.Y
            Else
                ' For a sloped radius, l is the x step that makes the step (l, l·s) exactly
                ' |idist| long. The exact vertical and horizontal cases are handled first, so s is
                ' never infinite.
                Dim s As Single = CSng((p1.Y - center.Y) / (p1.X - center.X))
                Dim l As Single = Math.Sign(idist) * Math.Sign(p1.X - center.X) * CSng(Math.Sqrt(CDbl(idist * idist / (1 + s * s))))
                dist.X = p1.X + l
                dist.Y = p1.Y + l * s
            End If
            Return dist
        End Function

        Public Overrides Function GetPointForValue(ByVal val As Double) As BC_PointF
            Dim pt As New BC_PointF(0, 0)
            ' The value is mapped linearly onto the sweep. For example, with StartAngle 135,
            ' SweepAngle 270 and a range of 0 to 100, the value 50 gives 270°, the top centre.
            Dim angle As Double = StartAngle + SweepAngle * (val - Minimum) / Range
            If angle >= 360 Then
                angle = angle Mod 360
            End If
            If angle < 0 Then
                angle += 360
            End If
            ' Straight up and straight down return the exact top or bottom edge instead of a value
            ' worked out from sine and cosine.
            If angle = 270 Then
                Return New BC_PointF(Center.X, Top)
            ElseIf angle = 90 Then
                Return New BC_PointF(Center.X, Bottom)
            End If
            Dim s As Double = Math.Sin(angle * Math.PI / 180)
            Dim c As Double = Math.Cos(angle * Math.PI / 180)
            Dim rh As Single = Width / 2
            Dim rv As Single = Height / 2
            ' Uses the polar equation of an ellipse about its centre, where rE is the distance to
            ' the edge at this angle. For a 200×100 box at 0°, rh is 100, rv is 50 and cE is 0.75,
            ' so rE is 100 and the point is 100 right of Center.
            Dim cE As Single = 1 - rv * rv / (rh * rh)
            Dim rE As Single = rh * CSng(Math.Sqrt((1 - cE) / (1 - cE * c * c)))
            pt.X = CSng(c) * rE + Center.X
            pt.Y = CSng(s) * rE + Center.Y
            Return pt
        End Function

        ''' <summary>
        ''' Tick ends lie on the radial line through the value's point; l1 is the outward length and
        ''' l2 the inward one, and both are scaled by TickMajorLengthRatio for major ticks. In the
        ''' vertical and sloped cases p1 is the outward end; when the point sits level with Center
        ''' on the right, p1 is the inner end.
        ''' </summary>
        Public Overrides Sub GetTickEnds(ByVal v As Double, ByVal isMajor As Boolean, _
                                                     ByRef p1 As BC_PointF, ByRef p2 As BC_PointF)
            Dim p0 As BC_PointF = GetPointForValue(v)
            Dim center As BC_PointF = Me.Center
            Dim l1 As Single, l2 As Single
            If SweepAngle >= 0 Then
                l1 = TickLengthLeft
                l2 = TickLengthRight
            Else
                l1 = TickLengthRight
                l2 = TickLengthLeft
            End If
            If isMajor Then
                Dim ratio As Single = TickMajorLengthRatio
                l1 *= ratio
                l2 *= ratio
            End If

            If p0.X = center.X Then
                If p0.Y > center.Y Then
                    p1 = New BC_PointF(p0.X, p0.Y + l1)
                    p2 = New BC_PointF(p0.X, p0.Y - l2)
                Else
                    p1 = New BC_PointF(p0.X, p0.Y - l1)
                    p2 = New BC_PointF(p0.X, p0.Y + l2)
                End If
            ElseIf p0.Y = center.Y Then
                If p0.X > center.X Then
                    p1 = New BC_PointF(p0.X - l2, p0.Y)
                    p2 = New BC_PointF(p0.X + l1, p0.Y)
                Else
                    p1 = New BC_PointF(p0.X - l1, p0.Y)
                    p2 = New BC_PointF(p0.X + l2, p0.Y)
                End If
            Else
                Dim s As Single = CSng((p0.Y - center.Y) / (p0.X - center.X))
                ' m1 and m2 are the vertical parts of the tick lengths along slope s; dividing by
                ' s gives the horizontal part. For example, s = 1 and l1 = 10 give m1 ≈ 7.07. A
                ' slope of zero is already caught by the level case.
                Dim m1 As Single = CSng(Math.Sqrt(CDbl(l1 * s * (l1 * s) / (1 + s * s))))
                Dim m2 As Single = CSng(Math.Sqrt(CDbl(l2 * s * (l2 * s) / (1 + s * s))))
                If p0.Y > Me.Center.Y Then
                    p1 = New BC_PointF(p0.X + CSng(m1 / s), p0.Y + m1)
                    p2 = New BC_PointF(p0.X - CSng(m2 / s), p0.Y - m2)
                Else
                    p1 = New BC_PointF(p0.X - CSng(m1 / s), p0.Y - m1)
                    p2 = New BC_PointF(p0.X + CSng(m2 / s), p0.Y + m2)
                End If
            End If
        End Sub

        Public Overrides Function GetValueAtPoint(ByVal p As BC_PointF) As Double
            Dim v As Double
            ' The point is projected onto the arc along the line from Center. The success flag is
            ' ignored, so a point outside the sweep gives Minimum or Maximum.
            IntersectionWithLine(Center, p, v)
            Return v
        End Function

        ''' <summary>
        ''' Unwraps theta across 0/360 so it lies in the sweep's direction from sa. For example,
        ''' with sa 300, sw 120 and theta 30, theta becomes 390, which gives Minimum + 0.75 × Range.
        ''' </summary>
        Private Function GetValueForAngle(theta As Single, sa As Single, sw As Single) As Double
            If theta < sa AndAlso sw > 0 Then
                theta += 360
            End If
            If theta > sa AndAlso sw < 0 Then
                theta -= 360
            End If
            Dim val As Double = (theta - sa) / sw * Range + Minimum
            Return val
        End Function

        Public Overrides Function IntersectionWithLine(ByVal p1 As BC_PointF, ByVal p2 As BC_PointF, _
                                                       ByRef val As Double) As Boolean
            Dim p As New BC_PointF()
            ' A nearly zero width or height reduces the ellipse to a vertical or horizontal
            ' segment, which is intersected as a line instead.
            If Width < 1 Then
                GoStroke.NearestIntersectionOnLine(Position, New BC_PointF(Left, Top + Height), p1, p2, p)
            ElseIf Height < 1 Then
                GoStroke.NearestIntersectionOnLine(Position, New BC_PointF(Left + Width, Top), p1, p2, p)
            Else
                GoEllipse.NearestIntersectionOnEllipse(Bounds, p2, p1, p)
            End If
            Dim turn As Single = GoStroke.GetAngle(p.X - Center.X, p.Y - Center.Y)
            Dim sa As Single = StartAngle
            Dim sw As Single = SweepAngle
            If sw > 0 Then
                ' The sweep crosses 0°. For example, with sa 300 and sw 120 the end is at 60°, so
                ' a turn of 300° or more, or of 60° or less, lies on the arc.
                If sw + sa > 360 Then
                    If turn >= sa OrElse turn <= sa + sw - 360 Then
                        val = GetValueForAngle(turn, sa, sw)
                        Return True
                    Else
                        ' Outside the sweep, the value goes to whichever end is nearer in angle,
                        ' and False reports the miss.
                        If sa - turn < turn - (sa + sw - 360) Then
                            val = Minimum
                        Else
                            val = Maximum
                        End If
                        Return False
                    End If
                Else
                    If turn >= sa AndAlso turn <= sa + sw Then
                        val = GetValueForAngle(turn, sa, sw)
                        Return True
                    Else
                        If (sa - turn + 360) Mod 360 < (turn - (sa + sw) + 360) Mod 360 Then
                            val = Minimum
                        Else
                            val = Maximum
                        End If
                        Return False
                    End If
                End If
            Else
                ' For a negative sweep, turn is moved below sa so it can be compared directly with
                ' the range from sa + sw up to sa.
                If turn > sa Then turn -= 360
                If turn <= sa AndAlso turn >= sa + sw Then
                    val = GetValueForAngle(turn, sa, sw)
                    Return True
                Else
                    If Math.Min(Math.Abs(turn - sa), Math.Abs(turn - sa + 360)) < sa + sw - turn Then
                        val = Minimum
                    Else
                        val = Maximum
                    End If
                    Return False
                End If
            End If
        End Function

        Public Overrides ReadOnly Property Length() As Single
            Get
                ' Uses the approximation π·√(2(a²+b²) − (a−b)²/2) for the full ellipse perimeter,
                ' scaled by the sweep's share of 360°. For a circle of radius 50 this gives 100π.
                Dim a As Single = Math.Max(Width, Height) / 2
                Dim b As Single = Math.Min(Width, Height) / 2
                Dim len As Single = CSng((Math.PI * Math.Sqrt(CDbl(2 * (a * a + b * b) - (((a - b) * (a - b)) / 2)))))
                Return len * (Math.Abs(SweepAngle) / 360.0F)
            End Get
        End Property

        Public Const ChangedStartAngle As Integer = 13100
        Public Const ChangedSweepAngle As Integer = 13101


        <Description("Defines the starting angle (in degrees) of the elliptical scale."),
            Category("Appearance")>
        Public Overridable Property StartAngle() As Single
            Get
                Return myStartAngle
            End Get
            Set(ByVal value As Single)
                ' Negative angles get 360 added once, and angles above 360 are reduced with Mod,
                ' so -90 becomes 270 and 450 becomes 90. The path is reset and the change recorded
                ' only if the stored value actually changes.
                Dim oldVal As Single = myStartAngle
                If value < 0 Then
                    myStartAngle = value + 360
                ElseIf value > 360 Then
                    myStartAngle = value Mod 360
                Else
                    myStartAngle = value
                End If
                If oldVal <> myStartAngle Then
                    ResetPath() ' path will change
                    Changed(ChangedStartAngle, 0, Nothing, MakeRect(oldVal), 0, Nothing, MakeRect(value))
                End If
            End Set
        End Property

        <Description("Defines the starting angle (in degrees) of the elliptical scale."),
            Category("Appearance")>
        Public Overridable Property SweepAngle() As Single
            Get
                Return mySweepAngle
            End Get
            Set(ByVal value As Single)
                ' The sweep is clamped to the range -360 to 360; its sign sets the drawing
                ' direction and which tick side faces outward.
                Dim oldVal As Single = mySweepAngle
                If value > 360 Then
                    mySweepAngle = 360
                ElseIf value < -360 Then
                    mySweepAngle = -360
                Else
                    mySweepAngle = value
                End If
                If (oldVal <> mySweepAngle) Then
                    ResetPath() ' path will change
                    Changed(ChangedSweepAngle, 0, Nothing, MakeRect(oldVal), 0, Nothing, MakeRect(value))
                End If
            End Set
        End Property

        Private myStartAngle As Single ' angle in degrees, 0 is due east (to the right)
        ''' <summary>
        ''' The default sweep of 360 draws a full ellipse.
        ''' </summary>
        Private mySweepAngle As Single = 360 ' angle in degrees
    End Class

End Namespace
