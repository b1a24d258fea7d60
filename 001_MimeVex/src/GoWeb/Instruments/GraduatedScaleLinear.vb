' Draws a graduated scale as a straight line from a start point to an end point, and maps values
' from Minimum to Maximum linearly along it. The two points are the master state: each setter,
' undo replay and bounds change stores them, then calls ResetPath and AdjustTickOffset so the
' cached perpendicular tick offsets stay in step. Those offsets drive tick placement and hit
' testing, while label placement works out its own perpendicular direction. Users reshape the
' scale through two resize handles, ids 8192 and 8193, which DoResize maps back to the start and
' end points.
Option Explicit On 
Option Strict On 

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Namespace GoWeb.Instruments
<Serializable()> _
Public Class GraduatedScaleLinear
    Inherits GraduatedScale
    Private myStart As PointF = New PointF(0.0F, 0.0F)
    Private myEnd As PointF = New PointF(0.0F, 0.0F)

    ''' <summary>
    ''' Offsets from a point on the line to the ends of its left and right ticks, kept up to date by
    ''' AdjustTickOffset.
    ''' </summary>
    Private myLeftTickOffset As SizeF = New SizeF(0, 0)
    Private myRightTickOffset As SizeF = New SizeF(0, 0)


    ''' <summary>
    ''' Subhint codes passed to Changed by the point setters and OnBoundsChanged, and matched again
    ''' in ChangeValue for undo and redo.
    ''' </summary>
    Public Const ChangedStartPoint As Integer = 13200
    Public Const ChangedEndPoint As Integer = 13201

    ''' <summary>
    ''' SelectionHandle points for the scale.
    ''' </summary>
    ''' <param name="sel"></param>
    ''' <param name="selectedObj"></param>
    Public Overrides Sub AddSelectionHandles(ByVal sel As GoSelection, ByVal selectedObj As GoObject)
        Dim v As GoView = sel.View
        ' With no view, both flags are True, so only the object's own CanResize and CanReshape
        ' settings decide.
        Dim isShift As Boolean = (v Is Nothing) OrElse v.CanResizeObjects()
        Dim isCtrl As Boolean = (v Is Nothing) OrElse v.CanReshapeObjects()

        If Me.CanResize() AndAlso isShift AndAlso Me.CanReshape() AndAlso isCtrl Then
            ' Existing handles are removed first, so only the two endpoint handles remain, and
            ' their ids must match the ones DoResize checks.
            Me.RemoveSelectionHandles(sel)
            sel.CreateResizeHandle(Me, selectedObj, StartPoint,
                                8192, True)
            sel.CreateResizeHandle(Me, selectedObj, EndPoint,
                                8193, True)
        Else
            MyBase.AddSelectionHandles(sel, selectedObj)
        End If
    End Sub

    Protected Overridable Sub AdjustTickOffset()
        Dim leftlength As Single = Me.TickLengthLeft
        Dim rightlength As Single = Me.TickLengthRight
        Dim startPoint As PointF = Me.StartPoint
        Dim endPoint As PointF = Me.EndPoint

        ' In a vertical line the ticks run along X; the line's direction decides which length goes
        ' to which side.
        If startPoint.X = endPoint.X Then
            If endPoint.Y < startPoint.Y Then
                Me.myLeftTickOffset = New SizeF(-leftlength, 0)
                Me.myRightTickOffset = New SizeF(rightlength, 0)
            Else
                Me.myLeftTickOffset = New SizeF(-rightlength, 0)
                Me.myRightTickOffset = New SizeF(leftlength, 0)
            End If
        ElseIf startPoint.Y = endPoint.Y Then
            If endPoint.X < startPoint.X Then
                Me.myLeftTickOffset = New SizeF(0, leftlength)
                Me.myRightTickOffset = New SizeF(0, -rightlength)
            Else
                Me.myLeftTickOffset = New SizeF(0, rightlength)
                Me.myRightTickOffset = New SizeF(0, -leftlength)
            End If
        Else
            ' The tick direction is perpendicular to the line,
            ' slope = -(End.X - Start.X) / (End.Y - Start.Y)
            ' Then we solve (sqrt(x*x + (slope*x)*(slope*x))) = length
            Dim slope As Single = -(endPoint.X - startPoint.X) / (endPoint.Y - startPoint.Y)
            Dim xvalleft As Single = CSng(Math.Sqrt(leftlength * slope * (leftlength * slope) / (1 + slope * slope)))
            Dim xvalright As Single = CSng(Math.Sqrt(rightlength * slope * (rightlength * slope) / (1 + slope * slope)))
            ' The sign of the offset flips with the X direction of the line, so "left" stays on
            ' the same side relative to the direction from start to end.
            If endPoint.X < startPoint.X Then
                Me.myLeftTickOffset = New SizeF(xvalleft / slope, xvalleft)
                Me.myRightTickOffset = New SizeF(-xvalright / slope, -xvalright)
            Else
                Me.myLeftTickOffset = New SizeF(-xvalleft / slope, -xvalleft)
                Me.myRightTickOffset = New SizeF(xvalright / slope, xvalright)
            End If
        End If
    End Sub

    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        Select Case (e.SubHint)
            Case ChangedStartPoint
                ' The point is written to the field instead of through the property, so replaying
                ' undo or redo raises no new Changed record.
                Dim valpoint As PointF = e.GetPoint(undo)
                Me.myStart = valpoint
                Me.ResetPath()
                Me.AdjustTickOffset()
            Case ChangedEndPoint
                Dim valpoint As PointF = e.GetPoint(undo)
                Me.myEnd = valpoint
                Me.ResetPath()
                Me.AdjustTickOffset()
            Case Else
                MyBase.ChangeValue(e, undo)
        End Select
    End Sub

    Protected Overrides Function ComputeBounds() As RectangleF
        ' The box holds only the two endpoints, so a horizontal or vertical scale gets zero height
        ' or width; the ticks are not included.
        Dim r As New RectangleF()
        r.X = Math.Min(StartPoint.X, EndPoint.X)
        r.Y = Math.Min(StartPoint.Y, EndPoint.Y)
        r.Width = Math.Abs(StartPoint.X - EndPoint.X)
        r.Height = Math.Abs(StartPoint.Y - EndPoint.Y)
        Return r
    End Function

    Protected Overrides Sub ComputePath(ByVal path As GraphicsPath)
        path.AddLine(StartPoint, EndPoint)
    End Sub

    Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
        ' The hit area is the four-sided band made by the tick ends at both endpoints, so a click
        ' anywhere between the left and right ticks counts as a hit.
        Dim path As New GraphicsPath()
        Dim ep As PointF = EndPoint
        Dim sp As PointF = StartPoint
        Dim ep1 As New PointF(ep.X + myLeftTickOffset.Width, ep.Y + myLeftTickOffset.Height)
        Dim ep2 As New PointF(ep.X + myRightTickOffset.Width, ep.Y + myRightTickOffset.Height)
        Dim sp1 As New PointF(sp.X + myRightTickOffset.Width, sp.Y + myRightTickOffset.Height)
        Dim sp2 As New PointF(sp.X + myLeftTickOffset.Width, sp.Y + myLeftTickOffset.Height)
        path.AddLine(ep1, ep2)
        path.AddLine(ep2, sp1)
        path.AddLine(sp1, sp2)
        path.AddLine(sp2, ep1)

        Dim res As Boolean = path.IsVisible(p)
        path.Dispose()
        Return res
    End Function

    ''' <summary>
    ''' Change the first/start point or the second/end point according to
    ''' the specified handle index: the start point handle or any later
    ''' handle, which moves the end point.
    ''' </summary>
    ''' <param name="view"></param>
    ''' <param name="origRect"></param>
    ''' <param name="newPoint"></param>
    ''' <param name="whichHandle"></param>
    ''' <param name="evttype"></param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    Public Overrides Sub DoResize(ByVal view As GoView, ByVal origRect As RectangleF, ByVal newPoint As PointF, _
    ByVal whichHandle As Integer, ByVal evttype As GoInputState, ByVal min As SizeF, ByVal max As SizeF)

        ' Handle ids below 8192 go to the base class, and so do endpoint drags while not resizing
        ' in real time, until the drag finishes or is cancelled.
        If whichHandle >= 8192 AndAlso (Me.ResizesRealtime OrElse evttype = GoInputState.Finish OrElse evttype = GoInputState.Cancel) Then
            If whichHandle = 8192 Then
                Me.StartPoint = newPoint
            Else
                Me.EndPoint = newPoint
            End If
        Else
            MyBase.DoResize(view, origRect, newPoint, whichHandle, evttype, min, max)
        End If
    End Sub

    Public Overrides Function GetLabelCenter(ByVal val As Double, ByVal drawLeft As Boolean) As PointF
        Dim pt As PointF = Me.GetPointForValue(val)
        Dim startPoint As PointF = Me.StartPoint
        Dim endPoint As PointF = Me.EndPoint
        Dim len As Single
        Dim pnt As New PointF()

        If drawLeft Then
            len = Me.TickLengthLeft
        Else
            len = -Me.TickLengthRight
        End If
        ' A non-zero tick length is doubled and then pushed further out by LabelDistance; for
        ' example, TickLengthLeft 5 and LabelDistance 3 give 13, and TickLengthRight 5 gives -13.
        ' With no tick, the label sits LabelDistance from the line.
        If len <> 0 Then
            len = len * 2 + Math.Sign(len) * Me.LabelDistance
        Else
            len = (If(drawLeft, 1.0F, -1.0F)) * Me.LabelDistance
        End If
        If endPoint.X = startPoint.X Then
            pnt.X = Math.Sign(endPoint.Y - startPoint.Y) * len + pt.X
            pnt.Y = pt.Y
        ElseIf endPoint.Y = startPoint.Y Then
            pnt.X = pt.X
            pnt.Y = Math.Sign(startPoint.X - endPoint.X) * len + pt.Y
        Else
            Dim slope As Single = -(endPoint.X - startPoint.X) / (endPoint.Y - startPoint.Y)
            ' The sign factors put the label on the side the offset belongs to; the square root
            ' scales the step along the perpendicular so that its total length equals len.
            Dim xoffset As Single = Math.Sign(slope) * Math.Sign(len) * Math.Sign(startPoint.X - endPoint.X) * CSng(Math.Sqrt((len * len) / (1 + slope * slope)))
            pnt.X = pt.X + xoffset
            pnt.Y = pt.Y + xoffset * slope
        End If
        Return pnt
    End Function

    Public Overrides Function GetPointForValue(ByVal val As Double) As PointF
        Dim start As PointF = StartPoint
        Dim min As Double = Minimum
        ' A zero-length line or an empty range (Minimum = Maximum) maps every value to the start
        ' point, which avoids dividing by zero below.
        If val = min OrElse start = EndPoint OrElse min = Maximum Then
            Return start
        ElseIf val = Maximum Then
            Return EndPoint
        Else
            Dim max As Double = Maximum
            ' Example: Minimum 0, Maximum 100, start (0,0), end (200,0) and val 25 give ratio 0.25
            ' and the point (50,0); values outside the range are extrapolated beyond the ends.
            Dim ratio As Double = (val - min) / (max - min)
            Dim [end] As PointF = EndPoint
            Return New PointF(start.X + CSng(([end].X - start.X) * ratio), start.Y + CSng(([end].Y - start.Y) * ratio))
        End If
    End Function


    Public Overrides Sub GetTickEnds(ByVal v As Double, ByVal isMajor As Boolean, ByRef p1 As PointF, ByRef p2 As PointF)
        Dim pt As PointF = Me.GetPointForValue(v)
        ' SizeF is a structure, so scaling these locals for major ticks leaves the cached offsets
        ' unchanged.
        Dim lefttickoffset As SizeF = Me.myLeftTickOffset
        Dim righttickoffset As SizeF = Me.myRightTickOffset
        If isMajor Then
            Dim len As Single = Me.TickMajorLengthRatio
            lefttickoffset.Width *= len
            lefttickoffset.Height *= len
            righttickoffset.Width *= len
            righttickoffset.Height *= len
        End If
        p1 = New PointF(pt.X + lefttickoffset.Width, pt.Y + lefttickoffset.Height)
        p2 = New PointF(pt.X + righttickoffset.Width, pt.Y + righttickoffset.Height)
    End Sub


    Public Overrides Function GetValueAtPoint(ByVal p As PointF) As Double
        Dim start As PointF = Me.StartPoint
        Dim [end] As PointF = Me.EndPoint
        Dim nearest As New PointF()
        ' The point is first projected onto the line, then interpolated along X, or along Y when
        ' the line is vertical; for example, start (0,0), end (200,0), range 0 to 100 and p
        ' (50,30) give 25.
        Call GoStroke.NearestPointOnLine(start, [end], p, nearest)
        Dim min As Double = Me.Minimum
        Dim max As Double = Me.Maximum
        If start = [end] Then
            Return min
        ElseIf start.X = [end].X Then
            Return min + (max - min) * (nearest.Y - start.Y) / ([end].Y - start.Y)
        Else
            Return min + (max - min) * (nearest.X - start.X) / ([end].X - start.X)
        End If
    End Function


    Public Overrides Function IntersectionWithLine(ByVal p1 As PointF, ByVal p2 As PointF, ByRef val As Double) As Boolean
        Dim pnt As PointF
        Dim result As Boolean = GoStroke.NearestIntersectionOnLine(Me.StartPoint, Me.EndPoint, p1, p2, pnt)
        ' The value comes from the intersection point returned by the helper, whatever result it
        ' reports.
        val = Me.GetValueAtPoint(pnt)
        Return result
    End Function

    Protected Overrides Sub OnBoundsChanged(ByVal old As RectangleF)
        MyBase.OnBoundsChanged(old)

        Dim pos As PointF = Me.Position
        Dim start As PointF = Me.StartPoint
        Dim oldstart As PointF = start
        Dim [end] As PointF = Me.EndPoint
        Dim oldend As PointF = [end]

        ' First the endpoints move by the same amount as the bounds' position, then they are
        ' scaled about the new left and top edges.
        start.X += pos.X - old.X
        [end].X += pos.X - old.X
        start.Y += pos.Y - old.Y
        [end].Y += pos.Y - old.Y

        ' An old width of zero is skipped so there is no division by zero; for example, old
        ' (0,0,100,50) and new (10,0,200,50) move end (100,50) to (110,50) and then to X =
        ' 2*(110-10)+10 = 210.
        If old.Width <> Me.Width AndAlso old.Width <> 0 Then
            start.X = (Me.Width / old.Width) * (start.X - Me.Left) + Me.Left
            [end].X = (Me.Width / old.Width) * ([end].X - Me.Left) + Me.Left
        End If
        If old.Height <> Me.Height AndAlso old.Height <> 0 Then
            start.Y = (Me.Height / old.Height) * (start.Y - Me.Top) + Me.Top
            [end].Y = (Me.Height / old.Height) * ([end].Y - Me.Top) + Me.Top
        End If

        If oldstart <> start Then
            ' The fields are written directly because going through the setters would mark the
            ' bounds invalid again during this bounds change; Changed is still raised so the move
            ' can be undone.
            Me.myStart = start
            Me.ResetPath()
            Me.AdjustTickOffset()
            Me.Changed(GraduatedScaleLinear.ChangedStartPoint, 0, Nothing, GoObject.MakeRect(oldstart), 0, Nothing, GoObject.MakeRect(start))
        End If

        If oldend <> [end] Then
            Me.myEnd = [end]
            Me.ResetPath()
            Me.AdjustTickOffset()
            Me.Changed(GraduatedScaleLinear.ChangedEndPoint, 0, Nothing, GoObject.MakeRect(oldend), 0, Nothing, GoObject.MakeRect([end]))
        End If

        Me.ResetPath()
    End Sub


    ''' <summary>
    ''' Gets or sets the ending point of the scale in document coordinates.
    ''' </summary>
    <Category("Appearance"), Description("A PointF that defines the ending point of the linear scale.")>
    Public Overridable Property EndPoint() As PointF
        Get
            Return Me.myEnd
        End Get
        Set(ByVal value As PointF)
            Dim oldpnt As PointF = Me.myEnd
            ' Setting the same point is ignored, so no path reset or undo record is produced.
            If oldpnt = value Then
                Return
            End If
            Me.myEnd = value
            Me.ResetPath()
            Me.AdjustTickOffset()
            ' Marks the bounds for recomputation through ComputeBounds; the old and new points are
            ' recorded wrapped as rectangles, which ChangeValue reads back with GetPoint.
            Me.InvalidBounds = True
            Me.Changed(ChangedEndPoint, 0, Nothing, GoObject.MakeRect(oldpnt), 0, Nothing, GoObject.MakeRect(value))
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the first, starting point of the scale in document coordinates.
    ''' </summary>
    <Category("Appearance"), Description("A PointF that defines the starting point of the linear scale.")>
    Public Overridable Property StartPoint() As PointF
        Get
            Return Me.myStart
        End Get
        Set(ByVal value As PointF)
            Dim oldpnt As PointF = Me.myStart
            If oldpnt = value Then
                Return
            End If
            Me.myStart = value
            Me.ResetPath()
            Me.AdjustTickOffset()
            Me.InvalidBounds = True
            Me.Changed(ChangedStartPoint, 0, Nothing, GoObject.MakeRect(oldpnt), 0, Nothing, GoObject.MakeRect(value))
        End Set
    End Property


    Public Overrides Property TickLengthLeft() As Single
        Get
            Return MyBase.TickLengthLeft
        End Get
        Set(ByVal value As Single)
            ' The value is compared after the base setter runs, so offsets are recomputed only
            ' when the stored length actually changed.
            Dim oldval As Single = Me.TickLengthLeft
            MyBase.TickLengthLeft = value
            If oldval <> Me.TickLengthLeft Then
                Me.AdjustTickOffset()
            End If
        End Set
    End Property


    Public Overrides Property TickLengthRight() As Single
        Get
            Return MyBase.TickLengthRight
        End Get
        Set(ByVal value As Single)
            Dim oldval As Single = Me.TickLengthRight
            MyBase.TickLengthRight = value
            If oldval <> Me.TickLengthRight Then
                Me.AdjustTickOffset()
            End If
        End Set
    End Property

End Class
End Namespace
