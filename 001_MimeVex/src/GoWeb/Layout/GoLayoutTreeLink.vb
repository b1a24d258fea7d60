' Holds one edge of a tree-layout network and, after layout, reshapes that edge's drawn stroke to
' route around its node. It also defines an event-args type that carries a progress value and a
' message. CommitPosition is the main path. It picks the end node from the layout's Path, derives
' a routing coordinate from that node's alignment and this link's RelativePoint, then inserts bend
' points beside the node according to the node's orthogonal angle. The From/To node, port and
' IGoLink end properties all read and write the same two fields, so they always agree.
Imports System.Drawing

Namespace GoWeb.Layout
    <Serializable()> _
    Public Class GoLayoutTreeLink
        Implements IGoLayoutNetworkLink, IGoLink
#Region " Fields "

        ''' <summary>
        ''' Backing store for UserFlags; nothing in this class interprets the bits.
        ''' </summary>
        Private myFlags As Integer
        ''' <summary>
        ''' Shared by FromNode, FromPort and the IGoLink FromNode/FromPort members, so assigning any
        ''' one changes all of them.
        ''' </summary>
        Private myFromNode As GoLayoutTreeNode
        ''' <summary>
        ''' Stroke reads this as either a GoStroke or a GoLabeledLink; any other type leaves the
        ''' link with no stroke to reshape.
        ''' </summary>
        Private myGoObject As GoObject
        Private myLinkUserData As Object
        Private myNetwork As GoLayoutTreeNetwork
        ''' <summary>
        ''' (0,0) is the value CommitPosition treats as "no offset", which skips rerouting unless
        ''' the node has RouteFirstRow set.
        ''' </summary>
        Private myRelativePoint As PointF = New PointF(0, 0)
        ''' <summary>
        ''' Shared by ToNode, ToPort and the IGoLink ToNode/ToPort members.
        ''' </summary>
        Private myToNode As GoLayoutTreeNode

#End Region ' Fields

#Region " Public Methods "

        ''' <summary>
        ''' Rewrites the stroke's points in place. It returns without changes when there is no
        ''' stroke, no end node, a zero RelativePoint without RouteFirstRow, or a GoLink that avoids
        ''' nodes. Network must be set, or reading Network.Layout throws NullReferenceException.
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
            Dim link = Stroke
            If link Is Nothing Then
                Return
            End If

            Dim n As GoLayoutTreeNode

            ' Destination uses the from end and Source uses the to end; any other Path value
            ' throws before the stroke is touched.
            Dim t As GoLayoutTree = Network.Layout
            Select Case t.Path
                Case GoLayoutTreePath.Destination
                    n = FromNode
                Case GoLayoutTreePath.Source
                    n = ToNode
                Case Else
                    Throw New InvalidOperationException("Unhandled Path value " & t.Path.ToString())
            End Select

            If n Is Nothing Then
                Return
            End If

            Dim rp = RelativePoint
            ' A zero offset means the link needs no detour unless the node asks for its first row
            ' to be routed.
            If rp.X = 0 AndAlso rp.Y = 0 AndAlso Not n.RouteFirstRow Then
                Return
            End If

            ' dep marks the RouteFirstRow case with a zero offset; in the bezier branches it
            ' replaces the four lead-in points with a single point.
            Dim dep = (rp.X = 0 AndAlso rp.Y = 0 AndAlso n.RouteFirstRow)

            Dim obj = n.GoObject
            Dim ls = n.LayerSpacing
            Dim rs = n.RowSpacing

            ' A stroke that is not a GoLink gives Nothing here, so orth and bez stay False and the
            ' straight-line branch is used.
            Dim lnk As GoLink = TryCast(link, GoLink)

            If (lnk Is Nothing OrElse Not lnk.AvoidsNodes) Then
                Dim orth = (lnk IsNot Nothing AndAlso lnk.Orthogonal)
                Dim bez = (lnk IsNot Nothing AndAlso lnk.Style = GoStrokeStyle.Bezier)
                ' New points go in the middle of the existing list: a 2-point stroke gives i = 1,
                ' between its endpoints, and a 5-point stroke gives i = 2.
                Dim i = link.PointsCount \ 2

                Dim first As PointF
                Dim second As PointF
                ' Trims the stroke back to four points by repeatedly deleting index 2; for
                ' example, 6 points lose two. Points 1 and 2 are then the inner segment, and the
                ' new points are inserted between them.
                If orth OrElse bez Then
                    ' This is an orthogonal or bezier link, treat middle "two" of 4 original curves points as the at/to offsets.
                    i = 2
                    While link.PointsCount > 4
                        link.RemovePoint(2)
                    End While

                    first = link.GetPoint(1)
                    second = link.GetPoint(2)
                Else
                    ' Use current first/last points as the at/to offsets.
                    first = link.GetPoint(0)
                    second = link.GetPoint(link.PointsCount - 1)
                End If

                ' Captured before any insertion; the alignment clamps below compare first against
                ' it.
                Dim lastold = link.GetPoint(link.PointsCount - 1)

                ' Convert.ToInt32 rounds the angle, so 0, 90 and 180 are matched by the rounded
                ' value. Any other value must be exactly 270, or the method throws.
                Dim angle As Single = GoLayoutTree.OrthoAngle(n)
                Select Case Convert.ToInt32(angle)
                    ' Angle 0: the detour runs to the right of the node's object at obj.Right +
                    ' ls, along the horizontal line my.
                    Case 0
                        Dim my As Single
                        ' End alignment starts at the bottom edge. With no Y offset and first
                        ' lying more than RowIndent below lastold, my moves up by at most
                        ' NodeIndent toward first.Y: Bottom 100, NodeIndent 10, first.Y 95 gives
                        ' Min(100, Max(95, 90)) = 95.
                        If n.Alignment = GoLayoutTreeAlignment.End Then
                            my = obj.Bottom + rp.Y
                            If rp.Y = 0 AndAlso first.Y > lastold.Y + n.RowIndent Then
                                my = Math.Min(my, Math.Max(first.Y, my - n.NodeIndent))
                            End If
                        ElseIf n.Alignment = GoLayoutTreeAlignment.Start Then
                            my = obj.Top + rp.Y
                            If rp.Y = 0 AndAlso first.Y < lastold.Y - n.RowIndent Then
                                my = Math.Max(my, Math.Min(first.Y, my + n.NodeIndent))
                            End If
                        ElseIf n.RouteAroundCentered OrElse (n.RouteAroundLastParent AndAlso n.MaxGenerationCount = 1) Then
                            my = obj.Top - n.SubtreeOffset.Height + rp.Y
                        Else
                            my = obj.Center.Y + rp.Y
                        End If

                        ' Without dep, inserts six points: first.X on my, then the turn at
                        ' obj.Right + ls, two thirds-spaced points and a far point, then second.X.
                        ' With Right 100, ls 20, rp.X 50 and rs 5, the X values are 120, 135, 150,
                        ' 165 and 165.
                        If bez Then
                            If Not dep Then
                                link.InsertPoint(i, New PointF(first.X, my))
                                i += 1

                                link.InsertPoint(i, New PointF(obj.Right + ls, my))
                                i += 1
                                link.InsertPoint(i, New PointF(obj.Right + ls + (rp.X - rs) / 3.0F, my))
                                i += 1
                                link.InsertPoint(i, New PointF(obj.Right + ls + (rp.X - rs) * 2 / 3.0F, my))
                                i += 1
                            Else
                                ' With dep only the far point is added here, and the next insert
                                ' adds the same point again.
                                link.InsertPoint(i, New PointF(obj.Right + ls + (rp.X - rs), my))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(obj.Right + ls + (rp.X - rs), my))
                            i += 1
                            link.InsertPoint(i, New PointF(second.X, my))
                            i += 1
                        Else
                            ' For orthogonal links, an extra point at the gap midpoint on first.Y
                            ' keeps the first new segment horizontal.
                            If orth Then
                                link.InsertPoint(i, New PointF(obj.Right + ls / 2.0F, first.Y))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(obj.Right + ls / 2.0F, my))
                            i += 1
                            ' The far X backs off rs, or half of rs for orthogonal links: Right
                            ' 100, ls 20, rp.X 40 and rs 10 give 150 straight or 155 orthogonal.
                            link.InsertPoint(i, New PointF(obj.Right + ls + rp.X - (If(orth, rs / 2.0F, rs)), my))
                            i += 1
                            If orth Then
                                ' Reuses the X of the point just inserted and takes second's Y, so
                                ' the last segment into second stays vertical.
                                Dim last = link.GetPoint(i - 1)
                                link.InsertPoint(i, New PointF(last.X, second.Y))
                                i += 1
                            End If
                        End If

                        ' Each angle case returns after inserting, so nothing runs after the
                        ' Select.
                        Return
                    ' Angle 90 is case 0 with the axes swapped: mx is derived from X edges and
                    ' RelativePoint.X, and the detour is placed below obj.Bottom.
                    Case 90
                        Dim mx As Single
                        ' The same End clamp as case 0, applied to X: mx moves left by at most
                        ' NodeIndent toward first.X.
                        If n.Alignment = GoLayoutTreeAlignment.End Then
                            mx = obj.Right + rp.X
                            If rp.X = 0 AndAlso first.X > lastold.X + n.RowIndent Then
                                mx = Math.Min(mx, Math.Max(first.X, mx - n.NodeIndent))
                            End If
                        ElseIf n.Alignment = GoLayoutTreeAlignment.Start Then
                            mx = obj.Left + rp.X
                            If rp.X = 0 AndAlso first.X < lastold.X - n.RowIndent Then
                                mx = Math.Max(mx, Math.Min(first.X, mx + n.NodeIndent))
                            End If
                        ElseIf n.RouteAroundCentered OrElse (n.RouteAroundLastParent AndAlso n.MaxGenerationCount = 1) Then
                            mx = obj.Left - n.SubtreeOffset.Width + rp.X
                        Else
                            mx = obj.Center.X + rp.X
                        End If

                        ' The bezier points step downward from obj.Bottom + ls in thirds of (rp.Y
                        ' - rs), all on column mx.
                        If bez Then
                            If Not dep Then
                                link.InsertPoint(i, New PointF(mx, first.Y))
                                i += 1

                                link.InsertPoint(i, New PointF(mx, obj.Bottom + ls))
                                i += 1
                                link.InsertPoint(i, New PointF(mx, obj.Bottom + ls + (rp.Y - rs) / 3.0F))
                                i += 1
                                link.InsertPoint(i, New PointF(mx, obj.Bottom + ls + (rp.Y - rs) * 2 / 3.0F))
                                i += 1
                            Else
                                link.InsertPoint(i, New PointF(mx, obj.Bottom + ls + (rp.Y - rs)))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(mx, obj.Bottom + ls + (rp.Y - rs)))
                            i += 1
                            link.InsertPoint(i, New PointF(mx, second.Y))
                            i += 1
                        Else
                            ' The orthogonal lead-in point sits at first.X, halfway into the gap
                            ' below the node.
                            If orth Then
                                link.InsertPoint(i, New PointF(first.X, obj.Bottom + ls / 2.0F))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(mx, obj.Bottom + ls / 2.0F))
                            i += 1
                            link.InsertPoint(i, New PointF(mx, obj.Bottom + ls + rp.Y - (If(orth, rs / 2.0F, rs))))
                            i += 1
                            If orth Then
                                Dim last = link.GetPoint(i - 1)
                                link.InsertPoint(i, New PointF(second.X, last.Y))
                                i += 1
                            End If
                        End If

                        Return
                    ' Angle 180 mirrors case 0 to the left of the node. Offsets are subtracted
                    ' from obj.Left and rs is added back: Left 300, ls 20, rp.X -50 and rs 5 give
                    ' a far X of 235.
                    Case 180
                        Dim my As Single
                        If n.Alignment = GoLayoutTreeAlignment.End Then
                            my = obj.Bottom + rp.Y
                            If rp.Y = 0 AndAlso first.Y > lastold.Y + n.RowIndent Then
                                my = Math.Min(my, Math.Max(first.Y, my - n.NodeIndent))
                            End If
                        ElseIf n.Alignment = GoLayoutTreeAlignment.Start Then
                            my = obj.Top + rp.Y
                            If rp.Y = 0 AndAlso first.Y < lastold.Y - n.RowIndent Then
                                my = Math.Max(my, Math.Min(first.Y, my + n.NodeIndent))
                            End If
                        ElseIf n.RouteAroundCentered OrElse (n.RouteAroundLastParent AndAlso n.MaxGenerationCount = 1) Then
                            my = obj.Top - n.SubtreeOffset.Height + rp.Y
                        Else
                            my = obj.Center.Y + rp.Y
                        End If

                        If bez Then
                            If Not dep Then
                                link.InsertPoint(i, New PointF(first.X, my))
                                i += 1

                                link.InsertPoint(i, New PointF(obj.Left - ls, my))
                                i += 1
                                ' The thirds are taken of (rp.X + rs) and added to obj.Left - ls,
                                ' so a negative rp.X carries the points further left.
                                link.InsertPoint(i, New PointF(obj.Left - ls + (rp.X + rs) / 3.0F, my))
                                i += 1
                                link.InsertPoint(i, New PointF(obj.Left - ls + (rp.X + rs) * 2 / 3.0F, my))
                                i += 1
                            Else
                                link.InsertPoint(i, New PointF(obj.Left - ls + (rp.X + rs), my))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(obj.Left - ls + (rp.X + rs), my))
                            i += 1
                            link.InsertPoint(i, New PointF(second.X, my))
                            i += 1
                        Else
                            If orth Then
                                link.InsertPoint(i, New PointF(obj.Left - ls / 2.0F, first.Y))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(obj.Left - ls / 2.0F, my))
                            i += 1
                            ' The orthogonal variant adds half of rs instead of rs, mirroring the
                            ' rightward case.
                            link.InsertPoint(i, New PointF(obj.Left - ls + rp.X + (If(orth, rs / 2.0F, rs)), my))
                            i += 1
                            If orth Then
                                Dim last = link.GetPoint(i - 1)
                                link.InsertPoint(i, New PointF(last.X, second.Y))
                                i += 1
                            End If
                        End If

                        Return
                    Case Else
                        ' Only an exact 270 is accepted here; any other angle, such as 45, throws
                        ' InvalidOperationException.
                        If angle <> 270.0F Then
                            Throw New InvalidOperationException("Invalid angle " & angle.ToString())
                        End If

                        ' Angle 270 mirrors case 90 above the node: the detour starts at obj.Top -
                        ' ls.
                        Dim mx As Single
                        If n.Alignment = GoLayoutTreeAlignment.End Then
                            mx = obj.Right + rp.X
                            If rp.X = 0 AndAlso first.X > lastold.X + n.RowIndent Then
                                mx = Math.Min(mx, Math.Max(first.X, mx - n.NodeIndent))
                            End If
                        ElseIf n.Alignment = GoLayoutTreeAlignment.Start Then
                            mx = obj.Left + rp.X
                            If rp.X = 0 AndAlso first.X < lastold.X - n.RowIndent Then
                                mx = Math.Max(mx, Math.Min(first.X, mx + n.NodeIndent))
                            End If
                        ElseIf n.RouteAroundCentered OrElse (n.RouteAroundLastParent AndAlso n.MaxGenerationCount = 1) Then
                            mx = obj.Left - n.SubtreeOffset.Width + rp.X
                        Else
                            mx = obj.Center.X + rp.X
                        End If

                        If bez Then
                            If Not dep Then
                                link.InsertPoint(i, New PointF(mx, first.Y))
                                i += 1

                                link.InsertPoint(i, New PointF(mx, obj.Top - ls))
                                i += 1
                                ' The steps are thirds of (rp.Y + rs) measured from obj.Top - ls.
                                link.InsertPoint(i, New PointF(mx, obj.Top - ls + (rp.Y + rs) / 3.0F))
                                i += 1
                                link.InsertPoint(i, New PointF(mx, obj.Top - ls + (rp.Y + rs) * 2 / 3.0F))
                                i += 1
                            Else
                                link.InsertPoint(i, New PointF(mx, obj.Top - ls + (rp.Y + rs)))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(mx, obj.Top - ls + (rp.Y + rs)))
                            i += 1
                            link.InsertPoint(i, New PointF(mx, second.Y))
                            i += 1
                        Else
                            If orth Then
                                link.InsertPoint(i, New PointF(first.X, obj.Top - ls / 2.0F))
                                i += 1
                            End If
                            link.InsertPoint(i, New PointF(mx, obj.Top - ls / 2.0F))
                            i += 1
                            ' The orthogonal variant adds half of rs and the straight variant adds
                            ' all of rs, mirroring case 90.
                            link.InsertPoint(i, New PointF(mx, obj.Top - ls + rp.Y + (If(orth, rs / 2.0F, rs))))
                            i += 1
                            If orth Then
                                Dim last = link.GetPoint(i - 1)
                                link.InsertPoint(i, New PointF(second.X, last.Y))
                                i += 1
                            End If
                        End If

                        Return
                End Select
            End If
        End Sub

        ''' <summary>
        ''' ToNode is tested first, so a self-loop returns FromNode, which is the same node. An
        ''' argument that is not a GoLayoutTreeNode becomes Nothing and can match a missing end,
        ''' returning the opposite end.
        ''' </summary>
        Public Function GetOtherNode(ByVal n As IGoNode) As GoLayoutTreeNode
            Dim node = TryCast(n, GoLayoutTreeNode)

            If ToNode Is node Then
                Return FromNode
            Else
                If FromNode Is node Then
                    Return ToNode
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Nodes double as ports, so this repeats GetOtherNode's matching with the port cast to a
        ''' tree node.
        ''' </summary>
        Public Function GetOtherPort(ByVal p As IGoPort) As GoLayoutTreeNode
            Dim n = TryCast(p, GoLayoutTreeNode)

            If ToNode Is n Then
                Return FromNode
            Else
                If FromNode Is n Then
                    Return ToNode
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Explicit interface members forward to the typed versions, which widen the result back to
        ''' the interface type.
        ''' </summary>
        Private Function IGoLink_GetOtherNode(ByVal n As IGoNode) As IGoNode Implements IGoLink.GetOtherNode
            Return GetOtherNode(n)
        End Function

        Private Function IGoLink_GetOtherPort(ByVal p As IGoPort) As IGoPort Implements IGoLink.GetOtherPort
            Return GetOtherPort(p)
        End Function

        ''' <summary>
        ''' The interface notification does nothing and does not call the overridable OnPortChanged,
        ''' so overriding that method has no effect on IGoLink callers.
        ''' </summary>
        Private Sub IGoLink_OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF) Implements IGoLink.OnPortChanged
        End Sub

        ''' <summary>
        ''' Has the same behaviour as the public Unlink; without a network it does nothing.
        ''' </summary>
        Private Sub IGoLink_Unlink() Implements IGoLink.Unlink
            If Network IsNot Nothing Then Network.DeleteLink(Me)
        End Sub

        Public Overridable Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF)
        End Sub

        ''' <summary>
        ''' Swaps only the end fields; the ports swap with them, but the stroke and RelativePoint
        ''' are left as they are.
        ''' </summary>
        Public Sub ReverseLink()
            Dim n = myFromNode
            myFromNode = myToNode
            myToNode = n
        End Sub

        ''' <summary>
        ''' Removal is delegated to the owning network; a link not attached to a network is left
        ''' unchanged.
        ''' </summary>
        Public Sub Unlink() Implements IGoLayoutNetworkLink.Unlink
            If Network IsNot Nothing Then Network.DeleteLink(Me)
        End Sub

#End Region 'Public Methods

#Region " Public Properties "

        Public Property FromNode() As GoLayoutTreeNode
            Get
                Return myFromNode
            End Get
            Set(ByVal value As GoLayoutTreeNode)
                myFromNode = value
            End Set
        End Property

        ''' <summary>
        ''' An alias of FromNode over the same field.
        ''' </summary>
        Public Property FromPort() As GoLayoutTreeNode
            Get
                Return myFromNode
            End Get
            Set(ByVal value As GoLayoutTreeNode)
                myFromNode = value
            End Set
        End Property

        ''' <summary>
        ''' Stroke derives the drawable stroke from this object, so replacing it changes what
        ''' CommitPosition edits.
        ''' </summary>
        Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject, IGoLink.GoObject
            Get
                Return myGoObject
            End Get
            Set(ByVal value As GoObject)
                myGoObject = value
            End Set
        End Property

        Public Property Network() As GoLayoutTreeNetwork
            Get
                Return myNetwork
            End Get
            Set(ByVal value As GoLayoutTreeNetwork)
                myNetwork = value
            End Set
        End Property

        Private ReadOnly Property IGoLink_FromNode() As IGoNode Implements IGoLink.FromNode
            Get
                Return myFromNode
            End Get
        End Property

        ''' <summary>
        ''' DirectCast throws InvalidCastException for a port that is not a GoLayoutTreeNode;
        ''' Nothing is accepted and clears the end.
        ''' </summary>
        Private Property IGoLink_FromPort() As IGoPort Implements IGoLink.FromPort
            Get
                Return myFromNode
            End Get
            Set(ByVal value As IGoPort)
                myFromNode = DirectCast(value, GoLayoutTreeNode)
            End Set
        End Property

        Private ReadOnly Property IGoLink_ToNode() As IGoNode Implements IGoLink.ToNode
            Get
                Return myToNode
            End Get
        End Property

        Private Property IGoLink_ToPort() As IGoPort Implements IGoLink.ToPort
            Get
                Return myToNode
            End Get
            Set(ByVal value As IGoPort)
                ' The same cast rule as FromPort applies to the to end.
                myToNode = DirectCast(value, GoLayoutTreeNode)
            End Set
        End Property

        ''' <summary>
        ''' CommitPosition uses X for angles 0 and 180 and Y for 90 and 270; both values are also
        ''' used when computing the perpendicular line.
        ''' </summary>
        Public Property RelativePoint() As PointF
            Get
                Return myRelativePoint
            End Get
            Set(ByVal value As PointF)
                myRelativePoint = value
            End Set
        End Property

        ''' <summary>
        ''' Get the link that has a valid stroke.
        ''' </summary>
        Public Overridable ReadOnly Property Stroke() As GoStroke Implements IGoLayoutNetworkLink.Stroke
            Get
                ' GoStroke is tested first; a labeled link yields its inner RealLink. Any other
                ' object yields Nothing, which makes CommitPosition a no-op.
                If TypeOf GoObject Is GoStroke Then Return CType(GoObject, GoStroke)
                If TypeOf GoObject Is GoLabeledLink Then Return DirectCast(GoObject, GoLabeledLink).RealLink
                Return Nothing
            End Get
        End Property

        Public Property ToNode() As GoLayoutTreeNode
            Get
                Return myToNode
            End Get
            Set(ByVal value As GoLayoutTreeNode)
                myToNode = value
            End Set
        End Property

        ''' <summary>
        ''' An alias of ToNode over the same field.
        ''' </summary>
        Public Property ToPort() As GoLayoutTreeNode
            Get
                Return myToNode
            End Get
            Set(ByVal value As GoLayoutTreeNode)
                myToNode = value
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned unchanged; this class never reads it.
        ''' </summary>
        Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
            Get
                Return myFlags
            End Get
            Set(ByVal value As Integer)
                myFlags = value
            End Set
        End Property

        ''' <summary>
        ''' An opaque slot for caller data, kept only by reference.
        ''' </summary>
        Public Property UserObject() As Object Implements IGoGraphPart.UserObject
            Get
                Return myLinkUserData
            End Get
            Set(ByVal value As Object)
                myLinkUserData = value
            End Set
        End Property

#End Region 'Public Properties

    End Class

    ''' <summary>
    ''' Carries a layout progress value and a message; both stay writable after construction.
    ''' </summary>
    <Serializable()> _
    Public Class GoLayoutProgressEventArgs
        Inherits EventArgs

#Region " Constructors "

        ''' <summary>
        ''' done is stored as given, with no range check.
        ''' </summary>
        Public Sub New(ByVal done As Single, ByVal msg As String)
            myProgress = done
            myMessage = msg
        End Sub

#End Region ' Constructors

#Region " Fields "

        Private myMessage As String
        Private myProgress As Single

#End Region ' Fields

#Region " Public Properties "

        Public Property Message() As String
            Get
                Return myMessage
            End Get
            Set(ByVal value As String)
                myMessage = value
            End Set
        End Property

        Public Property Progress() As Single
            Get
                Return myProgress
            End Get
            Set(ByVal value As Single)
                myProgress = value
            End Set
        End Property

#End Region ' Public Properties

    End Class

End Namespace
