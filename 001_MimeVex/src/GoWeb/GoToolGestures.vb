Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' Drags the selection: a move, or with Control a copy. It starts on a drag that began over
    ''' a movable (or copyable) selectable object, which it selects first.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolDragging
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>
        ''' The drag starts only once the pointer has moved from the press point. The object under
        ''' the press must be selectable. With Control held, copying must be allowed by both the
        ''' view and the object. Otherwise moving must be allowed by both.
        ''' </summary>
        Public Overrides Function CanStart() As Boolean
            If FirstInput.DocPoint = LastInput.DocPoint Then Return False
            Dim obj As GoObject = View.PickObject(True, False, FirstInput.DocPoint, True)
            If obj Is Nothing Then Return False
            ' With Control held only the copy permissions are tested, so an object that can be
            ' copied but not moved still starts a drag.
            If FirstInput.Control Then Return View.CanCopyObjects() AndAlso obj.CanCopy()
            Return View.CanMoveObjects() AndAlso obj.CanMove()
        End Function

        Public Overrides Sub Start()
            ' This picks again at the same press point that CanStart tested. Pressing on an object
            ' that is already selected keeps the whole selection, so several objects drag
            ' together. Pressing on an unselected object reselects through DoSelect first.
            Dim obj As GoObject = View.PickObject(True, False, FirstInput.DocPoint, True)
            If obj IsNot Nothing AndAlso Not Selection.Contains(obj) Then DoSelect(FirstInput)
            ' The mode is fixed at the press. Pressing or releasing Control later in the drag does
            ' not switch between copy and move.
            myCopying = FirstInput.Control
            ' myMoved is the total offset already applied to the selection. It lets later steps
            ' move only the remaining difference, and lets a reject or cancel move everything back
            ' by exactly that amount.
            myMoved = New SizeF()
            ' The transaction opened here is closed in exactly one place: DoMouseUp or
            ' DoCancelMouse.
            View.StartTransaction()
            ' CanStart needed the pointer to have moved, so this first call brings a realtime move
            ' up to the current point right away.
            DoMouseMove()
        End Sub

        ''' <summary>The offset from the press point to the current point.</summary>
        Private ReadOnly Property Offset() As SizeF
            Get
                ' For example, a press at (10,20) and a current point of (25,18) give an offset of
                ' (15,-2).
                Return New SizeF(LastInput.DocPoint.X - FirstInput.DocPoint.X, LastInput.DocPoint.Y - FirstInput.DocPoint.Y)
            End Get
        End Property

        Public Overrides Sub DoMouseMove()
            ' Only realtime moves change the document during the drag. Copies and non-realtime
            ' moves wait for the release. For example, if Offset is (15,-2) and myMoved is (10,0),
            ' the step is (5,-2).
            If Not myCopying AndAlso View.DragsRealtime Then MoveBy(Offset - myMoved)
        End Sub

        ''' <summary>Moves the movable top-level selected objects; links that join two ports follow them.</summary>
        Private Sub MoveBy(ByVal d As SizeF)
            ' A zero step returns before the loop and leaves myMoved unchanged.
            If d.IsEmpty Then Return
            ' The loop runs over a copied array, so a DoMove that changes the selection cannot
            ' disturb it.
            For Each obj As GoObject In Selection.CopyArray()
                If Not obj.CanMove() Then Continue For
                Dim lnk As IGoLink = TryCast(obj, IGoLink)
                ' A link joined to ports at both ends is skipped because it moves with its ports.
                ' A link with a loose end moves like any other object.
                If lnk IsNot Nothing AndAlso lnk.FromPort IsNot Nothing AndAlso lnk.ToPort IsNot Nothing Then Continue For
                Dim loc As PointF = obj.Location
                obj.DoMove(View, loc, New PointF(loc.X + d.Width, loc.Y + d.Height))
            Next
            ' The whole step is added even when some objects were skipped, because myMoved tracks
            ' the offset applied to the selection as a whole.
            myMoved += d
        End Sub

        Public Overrides Sub DoMouseUp()
            ' tname stays Nothing on a reject or an exception. The Finally block then aborts the
            ' transaction instead of finishing it under "Copy" or "Move".
            Dim tname As String = Nothing
            Try
                If View.DoSelectionDropReject(LastInput) Then
                    ' A rejected drop returns the selection to where it was at the press by
                    ' undoing the accumulated motion. A copy has moved nothing, so this step is
                    ' empty.
                    MoveBy(New SizeF(-myMoved.Width, -myMoved.Height))
                    Return
                End If
                If myCopying Then
                    ' A copy uses the full offset, because the originals never moved during the
                    ' drag.
                    View.CopySelection(Selection, Offset, False)
                    View.RaiseSelectionCopied()
                    tname = "Copy"
                Else
                    ' In a non-realtime drag myMoved is still zero, so the full offset is applied
                    ' here. In a realtime drag only the final difference is applied.
                    MoveBy(Offset - myMoved)
                    View.RaiseSelectionMoved()
                    tname = "Move"
                End If
                ' The drop hooks run after the moved or copied event. Their result is not used.
                View.DoSelectionDropped(LastInput)
            Finally
                If tname Is Nothing Then View.AbortTransaction() Else View.FinishTransaction(tname)
                StopTool()
            End Try
        End Sub

        Public Overrides Sub DoCancelMouse()
            ' Negating myMoved puts every moved object back at its starting location before the
            ' transaction is aborted.
            MoveBy(New SizeF(-myMoved.Width, -myMoved.Height))
            View.AbortTransaction()
            StopTool()
        End Sub

        Private myCopying As Boolean
        Private myMoved As SizeF
    End Class

    ''' <summary>Resizes the object of the selection handle pressed; raises ObjectResized.</summary>
    <Serializable()> _
    Public Class GoToolResizing
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        Private Function PickHandle() As IGoHandle
            Dim h As IGoHandle = TryCast(View.PickObject(False, True, FirstInput.DocPoint, False), IGoHandle)
            ' The second argument picks among selection handles. A handle without a spot ID, or
            ' without a selected object, counts as no handle, so callers may use h.SelectedObject
            ' directly.
            If h Is Nothing OrElse h.HandleID = GoObject.NoSpot OrElse h.SelectedObject Is Nothing Then Return Nothing
            Return h
        End Function

        Public Overrides Function CanStart() As Boolean
            If Not View.CanResizeObjects() Then Return False
            Dim h As IGoHandle = PickHandle()
            ' The object resized is the SelectionObject of the handle's selected object, so that
            ' object must exist and must allow resizing.
            Return h IsNot Nothing AndAlso h.SelectedObject.SelectionObject IsNot Nothing AndAlso h.SelectedObject.SelectionObject.CanResize()
        End Function

        Public Overrides Sub Start()
            ' This relies on CanStart having found a handle at the same press point, so h is used
            ' without a check.
            Dim h As IGoHandle = PickHandle()
            myHandleID = h.HandleID
            myObject = h.SelectedObject.SelectionObject
            ' The bounds are captured once. Every Resize call passes these same starting bounds
            ' with the current point, so each step is computed from the start rather than added to
            ' the previous one.
            myOriginalBounds = myObject.Bounds
            View.StartTransaction()
            Resize(FirstInput, GoInputState.Start)
        End Sub

        Private Sub Resize(ByVal evt As GoInputEventArgs, ByVal state As GoInputState)
            ' The size is bounded to at least 1 by 1 and at most 1E9 in each dimension.
            myObject.DoResize(View, myOriginalBounds, evt.DocPoint, myHandleID, state, New SizeF(1, 1), New SizeF(1.0E+9F, 1.0E+9F))
        End Sub

        Public Overrides Sub DoMouseMove()
            Resize(LastInput, GoInputState.Continue)
        End Sub

        Public Overrides Sub DoMouseUp()
            Try
                ' The Finish state lets the object complete the resize. The transaction is
                ' finished as "Resize" in the Finally block even if this throws.
                Resize(LastInput, GoInputState.Finish)
                View.RaiseObjectResized(myObject)
            Finally
                View.FinishTransaction("Resize")
                StopTool()
            End Try
        End Sub

        Public Overrides Sub DoCancelMouse()
            ' The Cancel state lets the object react to the cancelled resize before the
            ' transaction is aborted.
            Resize(LastInput, GoInputState.Cancel)
            View.AbortTransaction()
            StopTool()
        End Sub

        Private myObject As GoObject
        Private myHandleID As Integer
        Private myOriginalBounds As RectangleF
    End Class

    ''' <summary>
    ''' Draws a new link from the port pressed to the port (or the first port of the node)
    ''' released over, with the view's CreateLink; raises LinkCreated.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolLinking
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        Public Overrides Function CanStart() As Boolean
            ' This needs pointer movement since the press and the view's permission to link. The
            ' port must be found among selectable objects, not handles, and must accept outgoing
            ' links.
            If FirstInput.DocPoint = LastInput.DocPoint OrElse Not View.CanLinkObjects() Then Return False
            Dim p As IGoPort = TryCast(View.PickObject(True, False, FirstInput.DocPoint, False), IGoPort)
            Return p IsNot Nothing AndAlso p.CanLinkFrom()
        End Function

        Public Overrides Sub Start()
            myFromPort = TryCast(View.PickObject(True, False, FirstInput.DocPoint, False), IGoPort)
        End Sub

        ''' <summary>The port at p, or the first port of the node at p that takes links.</summary>
        Public Function FindTargetPort(ByVal p As PointF) As IGoPort
            ' The walk goes up from the picked object through its parents. A port found directly
            ' is returned without a CanLinkTo test. For a node, the result is the first of its
            ' Ports, in order, that accepts incoming links.
            Dim obj As GoObject = View.PickObject(True, False, p, False)
            While obj IsNot Nothing
                Dim port As IGoPort = TryCast(obj, IGoPort)
                If port IsNot Nothing Then Return port
                Dim node As GoNode = TryCast(obj, GoNode)
                If node IsNot Nothing Then
                    For Each np As IGoPort In node.Ports
                        If np.CanLinkTo() Then Return np
                    Next
                End If
                obj = obj.Parent
            End While
            Return Nothing
        End Function

        Public Overrides Sub DoMouseUp()
            Try
                Dim toPort As IGoPort = FindTargetPort(LastInput.DocPoint)
                ' No link is made when there is no source or target, when the target is the source
                ' itself, or when the source rejects the pair. These returns skip the transaction,
                ' but the outer Finally still stops the tool.
                If myFromPort Is Nothing OrElse toPort Is Nothing OrElse toPort Is myFromPort OrElse Not myFromPort.IsValidLink(toPort) Then Return
                Dim tname As String = Nothing
                View.StartTransaction()
                Try
                    Dim lnk As IGoLink = View.CreateLink(myFromPort, toPort)
                    ' CreateLink may return Nothing. tname then stays Nothing and is passed as is
                    ' to FinishTransaction.
                    If lnk IsNot Nothing Then
                        Selection.Select(lnk.GoObject)
                        View.RaiseLinkCreated(lnk.GoObject)
                        tname = "New Link"
                    End If
                Finally
                    View.FinishTransaction(tname)
                End Try
            Finally
                StopTool()
            End Try
        End Sub

        Public Overrides Sub DoCancelMouse()
            ' Nothing changes before the release, so cancelling only has to stop the tool.
            StopTool()
        End Sub

        Private myFromPort As IGoPort
    End Class

    ''' <summary>
    ''' Reconnects an end of a selected link: a drag from that end to another port (or node);
    ''' raises LinkRelinked.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolRelinking
        Inherits GoToolLinking

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>The selected link with an end at p; atEnd tells which.</summary>
        Private Function PickLinkEnd(ByVal p As PointF, ByRef atEnd As Boolean) As IGoLink
            ' An end is hit when the point lies within d on both axes, where d is the larger side
            ' of the handle size. For example, a 6 by 8 handle gives d = 8. An end at (100,50) is
            ' then hit by a press at (106,43), since the differences are 6 and 7.
            Dim d As Single = Math.Max(View.ResizeHandleSize.Width, View.ResizeHandleSize.Height)
            For Each obj As GoObject In Selection
                Dim lnk As IGoLink = TryCast(obj, IGoLink)
                Dim s As GoStroke = TryCast(obj, GoStroke)
                ' For a GoLabeledLink the end points come from its RealLink stroke.
                If s Is Nothing AndAlso TypeOf obj Is GoLabeledLink Then s = CType(obj, GoLabeledLink).RealLink
                If lnk Is Nothing OrElse s Is Nothing OrElse s.PointsCount < 2 Then Continue For
                Dim a As PointF = s.GetPoint(0), b As PointF = s.GetPoint(s.PointsCount - 1)
                ' The last point is tested first, so on a short link with both ends in range the
                ' To end is chosen.
                If Math.Abs(b.X - p.X) <= d AndAlso Math.Abs(b.Y - p.Y) <= d Then
                    atEnd = True
                    Return lnk
                End If
                If Math.Abs(a.X - p.X) <= d AndAlso Math.Abs(a.Y - p.Y) <= d Then
                    atEnd = False
                    Return lnk
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Function CanStart() As Boolean
            If FirstInput.DocPoint = LastInput.DocPoint OrElse Not View.CanLinkObjects() Then Return False
            ' The literal False only receives the end flag as a temporary value. CanStart learns
            ' only whether some selected link end was hit.
            Return PickLinkEnd(FirstInput.DocPoint, False) IsNot Nothing
        End Function

        Public Overrides Sub Start()
            myLink = PickLinkEnd(FirstInput.DocPoint, myAtEnd)
        End Sub

        Public Overrides Sub DoMouseUp()
            Try
                Dim port As IGoPort = FindTargetPort(LastInput.DocPoint)
                If myLink Is Nothing OrElse port Is Nothing Then Return
                ' other is the end that stays fixed. If the To end is being dragged, it is the
                ' From port, and the reverse.
                Dim other As IGoPort = If(myAtEnd, myLink.FromPort, myLink.ToPort)
                ' Dropping the end back on the port it already uses changes nothing.
                If port Is If(myAtEnd, myLink.ToPort, myLink.FromPort) Then Return
                ' Validity is always asked in the link's direction: From.IsValidLink(To). If the
                ' fixed end is unconnected, there is no check.
                If other IsNot Nothing AndAlso Not If(myAtEnd, other.IsValidLink(port), port.IsValidLink(other)) Then Return
                View.StartTransaction()
                Try
                    If myAtEnd Then myLink.ToPort = port Else myLink.FromPort = port
                    Dim r As IGoRoutable = TryCast(myLink, IGoRoutable)
                    ' Only links that implement IGoRoutable recompute their path after the port
                    ' changes.
                    If r IsNot Nothing Then r.UpdateRoute()
                    View.RaiseLinkRelinked(myLink.GoObject)
                Finally
                    View.FinishTransaction("Relink")
                End Try
            Finally
                StopTool()
            End Try
        End Sub

        Private myLink As IGoLink
        Private myAtEnd As Boolean
    End Class

    ''' <summary>
    ''' Drives an IGoActionObject (a gauge's indicator) pressed on: activated on the press,
    ''' adjusted while dragging, acted on at the release, cancelled on cancel.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolAction
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>The enabled action object at p, among its parents or their children.</summary>
        Public Function PickActionObject(ByVal p As PointF) As IGoActionObject
            ' At each level up the parent chain, the picked object wins if it is an enabled action
            ' object. Otherwise, if it is a group, the first enabled, viewable child in Backwards
            ' order is used. The picked object itself is not tested with CanView.
            Dim obj As GoObject = View.PickObject(True, False, p, False)
            While obj IsNot Nothing
                Dim a As IGoActionObject = TryCast(obj, IGoActionObject)
                If a IsNot Nothing AndAlso a.ActionEnabled Then Return a
                ' a press anywhere on a gauge drives its enabled indicator
                Dim g As GoGroup = TryCast(obj, GoGroup)
                If g IsNot Nothing Then
                    For Each child As GoObject In g.Backwards
                        a = TryCast(child, IGoActionObject)
                        If a IsNot Nothing AndAlso a.ActionEnabled AndAlso child.CanView() Then Return a
                    Next
                End If
                obj = obj.Parent
            End While
            Return Nothing
        End Function

        Public Overrides Function CanStart() As Boolean
            ' Unlike the drag tools, this needs no pointer movement, so a plain press can start
            ' it.
            Return PickActionObject(FirstInput.DocPoint) IsNot Nothing
        End Function

        Public Overrides Sub Start()
            myActionObject = PickActionObject(FirstInput.DocPoint)
            ' The flag is set before OnActionActivated runs, so the object already sees itself as
            ' active inside that call.
            myActionObject.ActionActivated = True
            myActionObject.OnActionActivated(View, FirstInput)
        End Sub

        Public Overrides Sub DoMouseMove()
            If myActionObject IsNot Nothing Then myActionObject.OnActionAdjusted(View, LastInput)
        End Sub

        Public Overrides Sub DoMouseUp()
            Try
                If myActionObject IsNot Nothing Then myActionObject.OnAction(View, LastInput)
            Finally
                ' Stop runs in the Finally block, so the active flag is cleared even if OnAction
                ' throws.
                [Stop]()
                StopTool()
            End Try
        End Sub

        Public Overrides Sub DoCancelMouse()
            ' The object is told about the cancel before Stop clears its flag.
            If myActionObject IsNot Nothing Then myActionObject.OnActionCancelled(View)
            [Stop]()
            StopTool()
        End Sub

        Public Overrides Sub [Stop]()
            If myActionObject IsNot Nothing Then myActionObject.ActionActivated = False
            ' Dropping the reference makes a second Stop call do nothing, and makes the mouse
            ' handlers skip the object.
            myActionObject = Nothing
        End Sub

        Private myActionObject As IGoActionObject
    End Class

End Namespace
