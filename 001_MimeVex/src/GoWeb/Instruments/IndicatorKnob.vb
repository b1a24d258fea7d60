' Draws a round knob indicator with three layers: a filled ellipse for the body, a light gray
' inner ring when a pen is set, and a filled triangular marker that points at the current value on
' the scale. ComputePath builds the triangle from Scale and Value, with its tip on an ellipse
' inset by one eighth of the smaller side. Paint draws the body, then the ring at that same inset,
' then the marker path in MarkerColor. The MarkerColor setter reports each real change through
' Changed with the ChangedMarkerColor subhint, and ChangeValue uses that subhint to restore the
' color on undo or redo while passing every other change to the base class.
Imports System.Drawing.Drawing2D

Namespace GoWeb.Instruments

    <Serializable()> _
    Public Class IndicatorKnob
        Inherits Indicator

        '''-------------------------------------------------------------------
        ''' <summary>Initializes a new instance of the IndicatorKnob class.</summary>
        '''-------------------------------------------------------------------
        Public Sub New()
            ' Black is the default marker color; setting it to Color.Empty later turns the marker
            ' off in Paint.
            Me.myMarkerColor = Color.Black
        End Sub

        '''-------------------------------------------------------------------
        ''' <summary>Something has changed.</summary>
        ''' <param name="e"> This object stores the arguments to this method: whether
        '''   it's a change to a <see cref="GoObject.Layer"/> or <see cref="GoObject.Parent"/>,
        '''   what kind of change, the subhint, the old value and the new value,
        '''   and the changed <see cref="GoObject.Bounds"/>.</param>
        ''' <param name="undo">If False, this is a redo, so you need to
        '''   set the value using <see cref="GoChangedEventArgs.GetValue">e.GetValue(false)</see>;
        '''   if True, this is an undo, so you need to set the value using
        '''   <see cref="GoChangedEventArgs.GetValue">e.GetValue(true)</see>.</param>
        '''-------------------------------------------------------------------
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            ' Only marker color changes are handled here; e.GetValue(undo) returns the old color
            ' when undoing and the new one when redoing, and the value is applied through the
            ' property setter.
            If e.SubHint = ChangedMarkerColor Then
                Dim modified As Color
                modified = CType(e.GetValue(undo), Color)
                Me.MarkerColor = modified
            Else
                MyBase.ChangeValue(e, undo)
            End If
        End Sub

        Protected Overrides Sub ComputePath(ByVal path As System.Drawing.Drawing2D.GraphicsPath)
            ' Without a scale there is no value position, so the path stays empty and no marker is
            ' drawn.
            If Me.Scale Is Nothing Then
                Return
            End If
            Dim p, centerPoint As PointF
            p = New PointF()
            centerPoint = Me.Center
            Dim t As Single
            ' The inset t is one eighth of the smaller side; for an 80 by 60 knob, t is 7.5, so
            ' the marker tip lies on an ellipse 7.5 units inside the bounds.
            t = Math.Min(Me.Width, Me.Height) / 8
            Dim rect As RectangleF
            rect = Me.Bounds
            MimeVex.GoWeb.Instruments.GraduatedScale.InflateRect(rect, -t, -t)
            ' Finds where the line from the value's point on the scale toward the center meets the
            ' inset ellipse and writes it into p; if there is no intersection, no marker is built.
            If GoEllipse.NearestIntersectionOnEllipse(rect, Me.Scale.GetPointForValue(Me.Value), centerPoint, p) Then
                ' When the tip lands on the center, the direction toward it is undefined, so no
                ' triangle is built.
                If p <> centerPoint Then
                    Dim v1, v2, v3 As PointF
                    ' The horizontal and vertical cases are handled separately because the general
                    ' case divides by the x difference and by the slope. Here the base is 2t back
                    ' toward the center, and the half-width is t/4; with t = 7.5 and p right of
                    ' center, v2 is (p.X - 15, p.Y - 1.875).
                    If p.Y = centerPoint.Y Then
                        v1 = p
                        v2 = New PointF(p.X - Math.Sign(p.X - centerPoint.X) * t * 2, p.Y - t / 4)
                        v3 = New PointF(p.X - Math.Sign(p.X - centerPoint.X) * t * 2, p.Y + t / 4)
                    ElseIf p.X = centerPoint.X Then
                        v1 = p
                        v2 = New PointF(p.X - t / 4, p.Y - Math.Sign(p.Y - centerPoint.Y) * t * 2)
                        v3 = New PointF(p.X + t / 4, p.Y - Math.Sign(p.Y - centerPoint.Y) * t * 2)
                    Else
                        ' m is the slope of the radius. cross = 2t/sqrt(1+m²) is the x part of a
                        ' 2t step back along it, and cross*m is its y part. dist =
                        ' (t/4)/sqrt(1+1/m²) is the x part of a t/4 offset along the perpendicular
                        ' (slope -1/m), so its y part is -dist/m. For m = 1 and t = 8, cross ≈
                        ' 11.31 and dist ≈ 1.41.
                        Dim m As Single
                        m = (p.Y - centerPoint.Y) / (p.X - centerPoint.X)
                        Dim cross As Single
                        cross = Math.Sign(p.X - centerPoint.X) * t * 2 / CSng(Math.Sqrt(1 + m * m))
                        Dim dist As Single
                        dist = t / 4 / CSng(Math.Sqrt(1 + 1 / (m * m)))
                        v1 = p
                        v2 = New PointF(p.X - cross + dist, p.Y - cross * m - dist / m)
                        v3 = New PointF(p.X - cross - dist, p.Y - cross * m + dist / m)
                    End If
                    ' The three edges are joined and closed, so the marker is filled as a solid
                    ' triangle.
                    path.AddLine(v1, v2)
                    path.AddLine(v2, v3)
                    path.AddLine(v3, v1)
                    path.CloseFigure()
                End If
            End If
        End Sub

        Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal view As GoView)
            MyBase.Paint(g, view)
            Dim r As RectangleF
            r = Me.Bounds
            Dim path As GraphicsPath
            ' The marker outline is fetched here and can be Nothing; that case is checked before
            ' drawing.
            path = Me.GetPath()
            DrawEllipse(g, view, Me.Pen, Me.Brush, r.X, r.Y, r.Width, r.Height)
            If Me.Pen IsNot Nothing Then
                ' The ring uses the same one-eighth inset as ComputePath, so the marker tip sits
                ' on it. The ring is drawn only when the knob has a pen.
                MimeVex.GoWeb.Instruments.GraduatedScale.InflateRect(r, -Math.Min(Me.Width, Me.Height) / 8, -Math.Min(Me.Width, Me.Height) / 8)
                Using ringPen As New Pen(Color.LightGray)
                    DrawEllipse(g, view, ringPen, Nothing, r.X, r.Y, r.Width, r.Height)
                End Using
            End If
            If Not path Is Nothing Then
                ' Color.Empty suppresses the marker even when a path exists.
                If Me.MarkerColor <> Color.Empty Then
                    ' The pen and brush are created on every paint and disposed right after
                    ' drawing the marker.
                    Using markerPen As New Pen(Me.MarkerColor), markerBrush As New SolidBrush(Me.MarkerColor)
                        DrawPath(g, view, markerPen, markerBrush, path)
                    End Using
                End If
            End If
        End Sub

        Private myMarkerColor As Color
        '''-------------------------------------------------------------------
        ''' <summary>
        ''' Get or set the marker color.
        ''' </summary>
        ''' <value>
        ''' This is System.Drawing.Color value. 
        ''' The default value is Color.Black.
        ''' </value>
        '''-------------------------------------------------------------------
        Public Overridable Property MarkerColor() As Color
            Get
                Return Me.myMarkerColor
            End Get
            Set(ByVal value As Color)
                Dim old As Color
                old = Me.myMarkerColor
                ' Assigning the current color does nothing, so it raises no change notification.
                If old <> value Then
                    Me.myMarkerColor = value
                    ' Passes the subhint along with the old and new colors, which ChangeValue
                    ' later reads back through e.GetValue.
                    Me.Changed(IndicatorKnob.ChangedMarkerColor, 0, old, GoObject.NullRect, 0, value, GoObject.NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ChangeValue matches on this subhint, so it must not equal any subhint that the base
        ''' classes handle.
        ''' </summary>
        Public Const ChangedMarkerColor As Integer = 13801

    End Class

End Namespace
