' Draws a gauge needle that runs from a pivot point toward the point its Scale assigns to the
' current Value, in one of three shapes: a single line, a kite or a bar. ComputePath builds the
' outline from PivotPoint, Length, Thickness and Style. ContainsPoint and GetValueForPoint use
' that same geometry for hit-testing and dragging. Each property setter clears the cached path and
' raises a change record. ChangeValue replays those records on undo and redo, and OnBoundsChanged
' keeps the pivot in proportion when the needle is moved or resized.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

#End Region ' Imports

Namespace GoWeb.Instruments

#Region " GoIndicatorNeedle "

    ''' <summary>
    ''' A value indicator with a needle and pivot point similar to the
    ''' images shown on a ship's compass.
    ''' </summary>
    ''' <remarks>
    ''' The <see cref="IndicatorNeedle" /> also has a
    ''' <see cref="IndicatorNeedleStyle" /> that determines the visual
    ''' style for the needle. The <see cref="IndicatorNeedle" /> is
    ''' constrained to a single scale.
    ''' </remarks>
	<Serializable()> Public Class IndicatorNeedle
		Inherits Indicator

#Region " Constants "

        ''' <summary>
        ''' Change hint codes. Each property setter passes one of these to Changed, and ChangeValue
        ''' matches on the same code to restore the old or new value.
        ''' </summary>
        Public Const ChangedConstantLength As Integer = 13501
        Public Const ChangedLength As Integer = 13502
        Public Const ChangedPivotPoint As Integer = 13500
        Public Const ChangedStyle As Integer = 13504
        Public Const ChangedThickness As Integer = 13503

#End Region ' Constants

#Region " Fields "

        ''' <summary>
        ''' Hit-test tolerance for the Line style: a click counts if it lies within 3 units of the
        ''' needle's line.
        ''' </summary>
        Private Const LINE_FUZZ As Single = 3.0

        Private myConstantLength As Boolean
        Private myLength As Single
        Private myPivotPoint As PointF
        Private myStyle As IndicatorNeedleStyle
        Private myThickness As Single

#End Region ' Fields

#Region " Constructors "

        ''' <summary>
        ''' Sets the defaults: pivot at (0,0), constant length on, length 50 and thickness 10. Style
        ''' is left at the enum's zero value, which matches its DefaultValue(0) attribute.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            myPivotPoint = New PointF(0, 0)
            myConstantLength = True
            myLength = 50
            myThickness = 10
        End Sub 'New

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' Restores a value during undo or redo. PivotPoint, Length and Thickness were saved as
        ''' rectangles by their setters, so they are read back with GetPoint or GetFloat.
        ''' ConstantLength and Style were saved as objects, so they are read with GetValue. Any
        ''' unknown hint is passed to the base class.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case IndicatorNeedle.ChangedPivotPoint
                    Me.PivotPoint = e.GetPoint(undo)
                Case IndicatorNeedle.ChangedConstantLength
                    Me.ConstantLength = CBool(e.GetValue(undo))
                Case IndicatorNeedle.ChangedLength
                    Me.Length = e.GetFloat(undo)
                Case IndicatorNeedle.ChangedThickness
                    Me.Thickness = e.GetFloat(undo)
                Case IndicatorNeedle.ChangedStyle
                    Me.Style = CType(e.GetValue(undo), IndicatorNeedleStyle)
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub 'ChangeValue

        ''' <summary>
        ''' When no Scale is set, the path is left empty. Otherwise the tip starts at the scale's
        ''' point for Value and, when ConstantLength is on, is moved along the pivot-to-tip
        ''' direction until it is Length away from the pivot.
        ''' </summary>
        Protected Overrides Sub ComputePath(ByVal path As GraphicsPath)
            If (Not Me.Scale Is Nothing) Then

                Dim frpMine As PointF = Me.PivotPoint
                Dim tip As PointF = Me.Scale.GetPointForValue(Me.Value)
                If (Me.ConstantLength) Then
                    Dim dist As Single = Me.Length
                    ' For Kite and Line the length is raised to at least half the thickness, so
                    ' the tip never falls inside the kite's back half.
                    If (dist < Me.Thickness / 2 AndAlso (Me.Style = IndicatorNeedleStyle.Kite OrElse Me.Style = IndicatorNeedleStyle.Line)) Then
                        dist = Me.Thickness / 2
                    End If
                    ' Vertical and horizontal directions are handled apart to avoid dividing by a
                    ' zero run. If the tip coincides with the pivot, Math.Sign gives 0 and the tip
                    ' stays on the pivot.
                    If (tip.X = frpMine.X) Then
                        tip.X = frpMine.X
                        tip.Y = frpMine.Y + Math.Sign(tip.Y - frpMine.Y) * dist
                    ElseIf (tip.Y = frpMine.Y) Then
                        tip.Y = frpMine.Y
                        tip.X = frpMine.X + Math.Sign(tip.X - frpMine.X) * dist
                    Else
                        ' Solves dy² = dist²·s²/(1+s²) and then dx = dy/s. Example: pivot (0,0),
                        ' scale point (3,4), Length 10 gives s = 4/3 and dy =
                        ' sqrt(100·(16/9)/(25/9)) = 8, so dx = 6 and the tip is (6,8).
                        Dim slope As Single = (tip.Y - frpMine.Y) / (tip.X - frpMine.X)
                        tip.Y = Math.Sign(tip.Y - frpMine.Y) * CSng(Math.Sqrt(dist * dist * slope * slope / (1 + slope * slope)))
                        tip.X = frpMine.X + tip.Y / slope
                        tip.Y += frpMine.Y
                    End If
                End If
                Dim thick2 As Single = Me.Thickness / 2
                Select Case Me.Style
                    Case IndicatorNeedleStyle.Line
                        path.AddLine(frpMine, tip)
                    Case IndicatorNeedleStyle.Kite
                        ' The kite has four corners: the tip, a back point bl half a thickness
                        ' behind the pivot, and two side points ar and al half a thickness to each
                        ' side of the pivot. Example: pivot (0,0), tip (10,0), Thickness 10 gives
                        ' ar (0,5), bl (-5,0) and al (0,-5).
                        Dim ar, al As PointF
                        Dim bl As PointF
                        If (tip.X = frpMine.X) Then
                            ar = New PointF(frpMine.X + thick2, frpMine.Y)
                            bl = New PointF(frpMine.X, frpMine.Y + Math.Sign(frpMine.Y - tip.Y) * thick2)
                            al = New PointF(frpMine.X - thick2, frpMine.Y)
                        ElseIf (tip.Y = frpMine.Y) Then
                            ar = New PointF(frpMine.X, frpMine.Y + thick2)
                            bl = New PointF(frpMine.X + Math.Sign(frpMine.X - tip.X) * thick2, frpMine.Y)
                            al = New PointF(frpMine.X, frpMine.Y - thick2)
                        Else
                            Dim slope As Single
                            Dim delta As Single

                            slope = (tip.Y - frpMine.Y) / (tip.X - frpMine.X)
                            ' D^2 = Δx^2 + Δy^2 and Δy = slope*Δx
                            ' THICK^2  = Δx^2 + (slope*Δx)^2
                            ' THICK^2  = Δx^2*(1 + slope^2)
                            ' Δx^2 = THICK^2 / (1 + slope^2)
                            delta = thick2 / CSng(Math.Sqrt(1 + slope * slope)) ' Δx
                            ' The sign of pivot minus tip puts bl on the far side of the pivot
                            ' from the tip.
                            delta *= Math.Sign(frpMine.X - tip.X)
                            bl = New PointF(frpMine.X + delta, frpMine.Y + delta * slope)

                            ' Switching to the perpendicular slope places ar and al across the
                            ' needle's axis, each thick2 from the pivot.
                            slope = -1 / slope
                            delta = thick2 / CSng(Math.Sqrt(1 + slope * slope))
                            ar = New PointF(frpMine.X + delta, frpMine.Y + delta * slope)
                            al = New PointF(frpMine.X - delta, frpMine.Y - delta * slope)
                        End If
                        path.AddLine(ar, bl)
                        path.AddLine(bl, al)
                        path.AddLine(al, tip)
                        path.AddLine(tip, ar)
                        path.CloseAllFigures()
                    Case IndicatorNeedleStyle.Bar
                        ' The bar is a rectangle Thickness wide. Its corners are offset thick2
                        ' along the perpendicular at both the pivot end and the tip end.
                        Dim al, ar As PointF
                        Dim bl, br As PointF
                        If (tip.X = frpMine.X) Then
                            al = New PointF(tip.X + thick2, tip.Y)
                            ar = New PointF(tip.X - thick2, tip.Y)
                            bl = New PointF(frpMine.X - thick2, frpMine.Y)
                            br = New PointF(frpMine.X + thick2, frpMine.Y)
                        ElseIf (tip.Y = frpMine.Y) Then
                            al = New PointF(tip.X, tip.Y + thick2)
                            ar = New PointF(tip.X, tip.Y - thick2)
                            bl = New PointF(frpMine.X, frpMine.Y - thick2)
                            br = New PointF(frpMine.X, frpMine.Y + thick2)
                        Else
                            Dim slope As Single
                            Dim delta As Single

                            slope = -1 / ((tip.Y - frpMine.Y) / (tip.X - frpMine.X))

                            ' D^2 = Δx^2 + Δy^2 and Δy = slope*Δx
                            ' THICK^2  = Δx^2 + (slope*Δx)^2
                            ' THICK^2  = Δx^2*(1 + slope^2)
                            ' Δx^2 = THICK^2 / (1 + slope^2)
                            delta = thick2 / CSng(Math.Sqrt(1 + slope * slope)) ' Δx
                            al = New PointF(frpMine.X + delta, frpMine.Y + delta * slope)
                            ar = New PointF(frpMine.X - delta, frpMine.Y - delta * slope)
                            bl = New PointF(tip.X - delta, tip.Y - delta * slope)
                            br = New PointF(tip.X + delta, tip.Y + delta * slope)
                        End If
                        path.AddLine(al, ar)
                        path.AddLine(ar, bl)
                        path.AddLine(bl, br)
                        path.AddLine(br, al)
                        path.CloseAllFigures()
                End Select
            End If
        End Sub 'ComputePath

        ''' <summary>
        ''' Without a Scale there is no needle geometry, so the base test is used. The Line style
        ''' tests distance to the drawn segment. The other styles need the point both inside the
        ''' bounds and inside the filled path.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            If (Me.Scale Is Nothing) Then
                Return MyBase.ContainsPoint(p)
            End If
            Select Case Me.Style
                Case IndicatorNeedleStyle.Line
                    Dim ptNear As PointF
                    Dim pts As PointF() = Me.GetPath().PathPoints
                    ' The last path point is the line's tip, so the distance is measured to the
                    ' segment from the pivot to the tip actually drawn.
                    GoStroke.NearestPointOnLine(Me.PivotPoint, pts(pts.Length - 1), p, ptNear)
                    Return ((p.X - ptNear.X) * (p.X - ptNear.X) + (p.Y - ptNear.Y) * (p.Y - ptNear.Y) <= LINE_FUZZ * LINE_FUZZ)
                Case Else
                    If (Not MyBase.ContainsPoint(p)) Then
                        Return False
                    End If
                    Return Me.GetPath().IsVisible(p)
            End Select
        End Function 'ContainsPoint

        ''' <summary>
        ''' Returns the scale value where the ray from the pivot through p meets the scale, which
        ''' lets the needle follow a drag. It reads Scale directly, so a scale must already be
        ''' assigned.
        ''' </summary>
        Public Overrides Function GetValueForPoint(ByVal p As PointF) As Double
            'Find point on line from Pivot point to mouse point 'p' closest to mouse point.
            Dim c As Double
            Me.Scale.IntersectionWithLine(Me.PivotPoint, p, c)
            Return c
        End Function 'GetValueForPoint

        ''' <summary>
        ''' Keeps the pivot at the same relative spot inside the bounds. Example: old X 0 and width
        ''' 100 with pivot X 50, new X 10 and width 200, gives 10 + 50·2 = 110. A zero old width or
        ''' height only shifts the pivot instead of scaling it.
        ''' </summary>
        Protected Overrides Sub OnBoundsChanged(ByVal old As RectangleF)
            MyBase.OnBoundsChanged(old)
            Dim r As RectangleF = Me.Bounds
            Dim pt As PointF = Me.PivotPoint
            Dim newPt As PointF = New PointF(r.X, r.Y)
            If (old.Width > 0) Then
                newPt.X += (pt.X - old.X) * (r.Width / old.Width)
            Else
                newPt.X += pt.X - old.X
            End If
            If (old.Height > 0) Then
                newPt.Y += (pt.Y - old.Y) * (r.Height / old.Height)
            Else
                newPt.Y += pt.Y - old.Y
            End If
            Me.PivotPoint = newPt
        End Sub 'OnBoundsChanged

#End Region ' Methods

#Region " Properties "

        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Whether the needle will maintain a set length.")> _
        <System.ComponentModel.DefaultValue(True)> _
        Public Property ConstantLength() As Boolean
            Get
                Return myConstantLength
            End Get
            Set(ByVal value As Boolean)
                Dim old As Boolean = myConstantLength
                ' As in the other setters, nothing is recorded when the value is unchanged, so
                ' no-op assignments add no undo step.
                If (old <> value) Then
                    myConstantLength = value
                    Me.ResetPath()
                    Me.Changed(IndicatorNeedle.ChangedConstantLength, 0, CType(old, Object), GoObject.NullRect, 0, CType(value, Object), GoObject.NullRect)
                End If
                myConstantLength = value
            End Set
        End Property

        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("The length to which the IndicatorNeedle will be drawn.")> _
        <System.ComponentModel.DefaultValue(50)> _
        Public Property Length() As Single
            Get
                Return myLength
            End Get
            Set(ByVal value As Single)
                Dim old As Single = myLength
                If (old <> value) Then
                    myLength = value
                    Me.ResetPath()
                    ' The old and new lengths are packed into rectangles with MakeRect so
                    ' ChangeValue can read them back with GetFloat.
                    Me.Changed(IndicatorNeedle.ChangedLength, 0, Nothing, GoObject.MakeRect(old), 0, Nothing, GoObject.MakeRect(value))
                End If
            End Set
        End Property

        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("A PointF that defines the starting point of the needle.")> _
        Public Property PivotPoint() As PointF
            Get
                Return myPivotPoint
            End Get
            Set(ByVal value As PointF)
                Dim old As PointF = myPivotPoint
                If (old <> value) Then
                    myPivotPoint = value
                    Me.ResetPath()
                    ' The points are packed into rectangles so ChangeValue can restore them with
                    ' GetPoint.
                    Me.Changed(IndicatorNeedle.ChangedPivotPoint, 0, Nothing, GoObject.MakeRect(old), 0, Nothing, GoObject.MakeRect(value))
                End If
            End Set
        End Property

        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("The style used to draw the IndicatorNeedle.")> _
        <System.ComponentModel.DefaultValue(0)> _
        Public Property Style() As IndicatorNeedleStyle
            Get
                Return myStyle
            End Get
            Set(ByVal value As IndicatorNeedleStyle)
                Dim old As IndicatorNeedleStyle = myStyle
                If (old <> value) Then
                    myStyle = value
                    ' Resetting the path makes the next drawing or hit test rebuild the outline in
                    ' the new shape.
                    Me.ResetPath()
                    Me.Changed(IndicatorNeedle.ChangedStyle, 0, CType(old, Object), GoObject.NullRect, 0, CType(value, Object), GoObject.NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Controls the width of the Kite and Bar outlines. It also sets the minimum needle length
        ''' for Kite and Line.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Used when drawing needles with the Kite or Bar style.")> _
        <System.ComponentModel.DefaultValue(10)> _
        Public Property Thickness() As Single
            Get
                Return myThickness
            End Get
            Set(ByVal value As Single)
                Dim old As Single = myThickness
                If (old <> value) Then
                    myThickness = value
                    Me.ResetPath()
                    Me.Changed(IndicatorNeedle.ChangedThickness, 0, Nothing, GoObject.MakeRect(old), 0, Nothing, GoObject.MakeRect(value))
                End If
            End Set
        End Property

#End Region ' Properties

    End Class 'GoIndicatorNeedle 

#End Region ' GoIndicatorNeedle

End Namespace ' MimeVex.GoWeb.Instruments
