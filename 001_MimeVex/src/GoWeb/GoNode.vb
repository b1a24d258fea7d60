Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>A group that holds ports; its links are those of its ports.</summary>
    <Serializable()> _
    Public Class GoNode
        Inherits GoGroup
        Implements IGoNode, IGoIdentifiablePart

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Each read returns a new enumerator over the node's direct children that implement
        ''' IGoPort; ports nested inside child groups are not included.
        ''' </summary>
        Public ReadOnly Property Ports() As GoNodePortEnumerator
            Get
                Return New GoNodePortEnumerator(Me)
            End Get
        End Property

        Private ReadOnly Property IGoNode_Ports() As IEnumerable Implements IGoNode.Ports
            Get
                Return Ports
            End Get
        End Property

        Private ReadOnly Property IGoNode_GoObject() As GoObject Implements IGoNode.GoObject
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Gathers links across every port: kind 0 gives all links, 1 the links whose ToPort is the
        ''' port, and 2 those whose FromPort is the port.
        ''' </summary>
        Private Function CollectLinks(ByVal kind As Integer) As ArrayList
            Dim a As New ArrayList()
            For Each p As IGoPort In Ports
                Dim src As IEnumerable = If(kind = 0, p.Links, If(kind = 1, p.SourceLinks, p.DestinationLinks))
                For Each l As IGoLink In src
                    ' A link between two ports of this node appears only once, even though both
                    ' ports list it.
                    If Not a.Contains(l) Then a.Add(l)
                Next
            Next
            ' A new list is built on each call, so callers can change links while walking it, but
            ' each read costs time in proportion to ports times links.
            Return a
        End Function

        Public ReadOnly Property Links() As IEnumerable Implements IGoNode.Links
            Get
                Return CollectLinks(0)
            End Get
        End Property

        ''' <summary>The links coming into this node.</summary>
        Public ReadOnly Property SourceLinks() As IEnumerable Implements IGoNode.SourceLinks
            Get
                Return CollectLinks(1)
            End Get
        End Property

        ''' <summary>The links going out of this node.</summary>
        Public ReadOnly Property DestinationLinks() As IEnumerable Implements IGoNode.DestinationLinks
            Get
                Return CollectLinks(2)
            End Get
        End Property

        ''' <summary>
        ''' Distinct nodes at the far end of incoming links; links whose FromNode is Nothing are
        ''' skipped, and a link from this node to itself lists this node.
        ''' </summary>
        Public ReadOnly Property Sources() As IEnumerable Implements IGoNode.Sources
            Get
                Dim a As New ArrayList()
                For Each l As IGoLink In SourceLinks
                    If l.FromNode IsNot Nothing AndAlso Not a.Contains(l.FromNode) Then a.Add(l.FromNode)
                Next
                Return a
            End Get
        End Property

        Public ReadOnly Property Destinations() As IEnumerable Implements IGoNode.Destinations
            Get
                Dim a As New ArrayList()
                For Each l As IGoLink In DestinationLinks
                    If l.ToNode IsNot Nothing AndAlso Not a.Contains(l.ToNode) Then a.Add(l.ToNode)
                Next
                Return a
            End Get
        End Property

        ''' <summary>
        ''' For a link that starts and ends on this node, GetOtherNode(Me) returns ToNode, which is
        ''' this node, so it appears in its own list.
        ''' </summary>
        Public ReadOnly Property Nodes() As IEnumerable Implements IGoNode.Nodes
            Get
                Dim a As New ArrayList()
                For Each l As IGoLink In Links
                    Dim n As IGoNode = l.GetOtherNode(Me)
                    If n IsNot Nothing AndAlso Not a.Contains(n) Then a.Add(n)
                Next
                Return a
            End Get
        End Property

        Public Property PartID() As Integer Implements IGoIdentifiablePart.PartID
            Get
                Return myPartID
            End Get
            Set(ByVal value As Integer)
                myPartID = value
            End Set
        End Property

        ''' <summary>
        ''' -1 means no part ID has been assigned.
        ''' </summary>
        Private myPartID As Integer = -1
    End Class

    ''' <summary>Enumerates the child ports (IGoPort) of a node.</summary>
    Public Structure GoNodePortEnumerator
        Implements IEnumerator, IEnumerable

        ''' <summary>
        ''' Starts before the first child; Current is only meaningful after MoveNext has returned
        ''' True.
        ''' </summary>
        Friend Sub New(ByVal node As GoGroup)
            myNode = node
            myIndex = -1
        End Sub

        ''' <summary>
        ''' Scans a copy of the children on every read.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Dim n As Integer = 0
                For Each o As GoObject In myNode.CopyArray()
                    If TypeOf o Is IGoPort Then n += 1
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property Current() As IGoPort
            Get
                Return CType(myNode(myIndex), IGoPort)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        ''' <summary>
        ''' Skips children that are not ports: for children [text, port, shape, port], the first
        ''' call stops at 1, the second at 3, and the third leaves the index at Count (4) and
        ''' returns False.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            While myIndex + 1 < myNode.Count
                myIndex += 1
                If TypeOf myNode(myIndex) Is IGoPort Then Return True
            End While
            ' Leaving the index at Count makes later calls keep returning False.
            myIndex = myNode.Count
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            myIndex = -1
        End Sub

        Public Function GetEnumerator() As GoNodePortEnumerator
            ' Because this is a Structure, the assignment copies it, so each For Each gets its own
            ' position and never moves the original.
            Dim e As GoNodePortEnumerator = Me
            e.Reset()
            Return e
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private myNode As GoGroup
        Private myIndex As Integer
    End Structure

    ''' <summary>
    ''' The place on a node where links attach. FromSpot/ToSpot choose the side a link leaves or
    ''' arrives at; NoSpot lets the route aim at the centre.
    ''' </summary>
    <Serializable()> _
    Public Class GoPort
        Inherits GoShape
        Implements IGoPort

        ''' <summary>
        ''' These subhints tag the port's own change records so ChangeValue can tell which property
        ''' to restore.
        ''' </summary>
        Public Const ChangedFromSpot As Integer = 1401
        Public Const ChangedToSpot As Integer = 1402
        Public Const ChangedStyle As Integer = 1403

        ''' <summary>
        ''' The defaults give an unselectable, non-resizable 7 by 7 shape with no pen.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Pen = Nothing
            Selectable = False
            Resizable = False
            Size = New SizeF(7, 7)
        End Sub

        ''' <summary>
        ''' The setter records a change only when the value really changes; NoSpot, the default,
        ''' makes GetLinkPoint aim at the other end.
        ''' </summary>
        Public Property FromSpot() As Integer
            Get
                Return myFromSpot
            End Get
            Set(ByVal value As Integer)
                Dim old As Integer = myFromSpot
                If old <> value Then
                    myFromSpot = value
                    Changed(ChangedFromSpot, old, Nothing, NullRect, value, Nothing, NullRect)
                End If
            End Set
        End Property

        Public Property ToSpot() As Integer
            Get
                Return myToSpot
            End Get
            Set(ByVal value As Integer)
                Dim old As Integer = myToSpot
                If old <> value Then
                    myToSpot = value
                    Changed(ChangedToSpot, old, Nothing, NullRect, value, Nothing, NullRect)
                End If
            End Set
        End Property

        Public Property Style() As GoPortStyle
            Get
                Return myStyle
            End Get
            Set(ByVal value As GoPortStyle)
                Dim old As GoPortStyle = myStyle
                If old <> value Then
                    myStyle = value
                    Changed(ChangedStyle, CInt(old), Nothing, NullRect, CInt(value), Nothing, NullRect)
                End If
            End Set
        End Property

        ''' <summary>An object painted in the port's bounds when Style is Object.</summary>
        Public Property PortObject() As GoObject
            Get
                Return myPortObject
            End Get
            Set(ByVal value As GoObject)
                myPortObject = value
            End Set
        End Property

        ''' <summary>
        ''' Walks up through the parents to the nearest IGoNode, so a port inside a group inside a
        ''' node reports that node; it returns Nothing when there is none.
        ''' </summary>
        Public ReadOnly Property Node() As IGoNode Implements IGoPort.Node
            Get
                Dim p As GoGroup = Parent
                While p IsNot Nothing
                    If TypeOf p Is IGoNode Then Return CType(p, IGoNode)
                    p = p.Parent
                End While
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IGoPort_GoObject() As GoObject Implements IGoPort.GoObject
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Links() As IEnumerable Implements IGoPort.Links
            Get
                ' Returns a copy, so callers can unlink while they iterate.
                Return New GoPortLinkEnumerator(New ArrayList(myLinks))
            End Get
        End Property

        ''' <summary>
        ''' A link whose two ends are this same port counts both as a source link and as a
        ''' destination link.
        ''' </summary>
        Public ReadOnly Property SourceLinks() As IEnumerable Implements IGoPort.SourceLinks
            Get
                Dim a As New ArrayList()
                For Each l As IGoLink In myLinks
                    If l.ToPort Is Me Then a.Add(l)
                Next
                Return New GoPortLinkEnumerator(a)
            End Get
        End Property

        Public ReadOnly Property DestinationLinks() As IEnumerable Implements IGoPort.DestinationLinks
            Get
                Dim a As New ArrayList()
                For Each l As IGoLink In myLinks
                    If l.FromPort Is Me Then a.Add(l)
                Next
                Return New GoPortLinkEnumerator(a)
            End Get
        End Property

        Public ReadOnly Property LinksCount() As Integer Implements IGoPort.LinksCount
            Get
                Return myLinks.Count
            End Get
        End Property

        Public ReadOnly Property SourceLinksCount() As Integer Implements IGoPort.SourceLinksCount
            Get
                Dim n As Integer = 0
                For Each l As IGoLink In myLinks
                    If l.ToPort Is Me Then n += 1
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property DestinationLinksCount() As Integer Implements IGoPort.DestinationLinksCount
            Get
                Dim n As Integer = 0
                For Each l As IGoLink In myLinks
                    If l.FromPort Is Me Then n += 1
                Next
                Return n
            End Get
        End Property

        ''' <summary>
        ''' Both adders fill the same list and ignore Nothing and duplicates; a link's direction is
        ''' read from its FromPort and ToPort, not from which adder was used.
        ''' </summary>
        Public Sub AddSourceLink(ByVal l As IGoLink) Implements IGoPort.AddSourceLink
            If l IsNot Nothing AndAlso Not myLinks.Contains(l) Then myLinks.Add(l)
        End Sub

        Public Sub AddDestinationLink(ByVal l As IGoLink) Implements IGoPort.AddDestinationLink
            If l IsNot Nothing AndAlso Not myLinks.Contains(l) Then myLinks.Add(l)
        End Sub

        Public Sub RemoveLink(ByVal l As IGoLink) Implements IGoPort.RemoveLink
            myLinks.Remove(l)
        End Sub

        ''' <summary>
        ''' Walks a copy because Unlink sets the link's ports to Nothing, and those setters call
        ''' RemoveLink, which changes this list.
        ''' </summary>
        Public Sub ClearLinks() Implements IGoPort.ClearLinks
            For Each l As IGoLink In myLinks.ToArray()
                l.Unlink()
                Dim obj As GoObject = l.GoObject
                ' The ports list a labeled link's inner GoLink, so the enclosing GoLabeledLink is
                ' removed instead of leaving an empty label group.
                If TypeOf obj.Parent Is GoLabeledLink Then obj = obj.Parent
                obj.Remove()
            Next
            ' Empties the list even for IGoLink implementations whose Unlink did not call
            ' RemoveLink.
            myLinks.Clear()
        End Sub

        Public Function ContainsLink(ByVal l As IGoLink) As Boolean Implements IGoPort.ContainsLink
            Return myLinks.Contains(l)
        End Function

        Public Function CopyLinksArray() As IGoLink() Implements IGoPort.CopyLinksArray
            Return CType(myLinks.ToArray(GetType(IGoLink)), IGoLink())
        End Function

        Public Overridable Function CanLinkFrom() As Boolean Implements IGoPort.CanLinkFrom
            Return True
        End Function

        Public Overridable Function CanLinkTo() As Boolean Implements IGoPort.CanLinkTo
            Return True
        End Function

        ''' <summary>
        ''' Override CanLinkFrom, CanLinkTo or this method to restrict which links may be made.
        ''' </summary>
        Public Overridable Function IsValidLink(ByVal [to] As IGoPort) As Boolean Implements IGoPort.IsValidLink
            Return [to] IsNot Nothing AndAlso CanLinkFrom() AndAlso [to].CanLinkTo()
        End Function

        ''' <summary>
        ''' Empty by default; subclasses can react to changes on their links.
        ''' </summary>
        Public Overridable Sub OnLinkChanged(ByVal link As IGoLink, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF) Implements IGoPort.OnLinkChanged
        End Sub

        ''' <summary>The point where a link from (or to) p meets this port.</summary>
        Public Overridable Function GetLinkPoint(ByVal spot As Integer, ByVal other As PointF) As PointF
            ' A real spot fixes the point; NoSpot aims at the other end: bounds 20 by 10 centred
            ' at (50, 50) with other at (150, 60) give dx 100 and dy 10, tx 0.1 and ty 0.5, so t
            ' is 0.1 and the point is (60, 51) on the right edge.
            If spot <> NoSpot Then Return GetSpotLocation(spot)
            Dim r As RectangleF = Bounds
            Dim c As PointF = Center
            ' Ports 1 unit wide or high, or smaller, simply use their centre.
            If r.Width <= 1 OrElse r.Height <= 1 Then Return c
            ' the edge of the bounding rectangle along the line to the other end
            Dim dx As Double = other.X - c.X, dy As Double = other.Y - c.Y
            ' When the other end sits on the centre there is no direction, so the centre is
            ' returned.
            If dx = 0 AndAlso dy = 0 Then Return c
            ' A zero component gets Double.MaxValue, so Math.Min picks the other axis.
            Dim tx As Double = If(dx = 0, Double.MaxValue, (r.Width / 2) / Math.Abs(dx))
            Dim ty As Double = If(dy = 0, Double.MaxValue, (r.Height / 2) / Math.Abs(dy))
            Dim t As Double = Math.Min(tx, ty)
            Return New PointF(CSng(c.X + dx * t), CSng(c.Y + dy * t))
        End Function

        ''' <summary>
        ''' Calls the base first, then passes ChangedBounds with the old and new bounds to every
        ''' link, which makes a GoLink reroute; this is skipped while the document's SuspendsRouting
        ''' is set.
        ''' </summary>
        Protected Overrides Sub OnBoundsChanged(ByVal old As RectangleF)
            MyBase.OnBoundsChanged(old)
            Dim doc As GoDocument = Document
            If doc IsNot Nothing AndAlso doc.SuspendsRouting Then Return
            ' Walks a copy so link handlers can change this port's link list.
            For Each l As IGoLink In myLinks.ToArray()
                l.OnPortChanged(Me, ChangedBounds, 0, Nothing, old, 0, Nothing, Bounds)
            Next
        End Sub

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            Select Case myStyle
                Case GoPortStyle.Invisible
                    Return
                Case GoPortStyle.Object
                    If myPortObject IsNot Nothing Then
                        ' PortObject is moved onto the port's bounds each time before painting, so
                        ' it follows the port.
                        myPortObject.Bounds = Bounds
                        myPortObject.Paint(g, view)
                        Return
                    End If
            End Select
            ' Reached for Rectangle, and for Object when no PortObject is set.
            MyBase.Paint(g, view)
        End Sub

        ''' <summary>
        ''' Reapplies the recorded integer for the chosen direction through the public setter, so a
        ''' new change is recorded only if the value differs.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case ChangedFromSpot
                    FromSpot = e.GetInt(undo)
                Case ChangedToSpot
                    ToSpot = e.GetInt(undo)
                Case ChangedStyle
                    Style = CType(e.GetInt(undo), GoPortStyle)
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' A port reached twice in one copy is copied only once.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim c As GoPort = CType(MyBase.CopyObject(env), GoPort)
            ' The copy starts with no links; copied links join it in GoLink.FinishCopy.
            c.myLinks = New ArrayList()
            ' A PortObject that sits in a layer is not copied here, so the copy keeps whatever
            ' reference MyBase.CopyObject gave it.
            If myPortObject IsNot Nothing AndAlso myPortObject.Layer Is Nothing Then c.myPortObject = myPortObject.CopyObject(env)
            Return c
        End Function

        Private myFromSpot As Integer = NoSpot
        Private myToSpot As Integer = NoSpot
        Private myStyle As GoPortStyle = GoPortStyle.Rectangle
        Private myPortObject As GoObject
        Private myLinks As New ArrayList()
    End Class

    ''' <summary>A port with a name, as used with a port label.</summary>
    <Serializable()> _
    Public Class GoGeneralNodePort
        Inherits GoPort

        Public Property Name() As String
            Get
                Return myName
            End Get
            Set(ByVal value As String)
                myName = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to an empty string rather than Nothing.
        ''' </summary>
        Private myName As String = ""
    End Class

    ''' <summary>
    ''' A stroke between two ports; it re-routes itself when a port moves.
    ''' </summary>
    <Serializable()> _
    Public Class GoLink
        Inherits GoStroke
        Implements IGoLink, IGoRoutable

        ''' <summary>
        ''' These subhints tag the link's own change records for ChangeValue.
        ''' </summary>
        Public Const ChangedFromPort As Integer = 1601
        Public Const ChangedToPort As Integer = 1602
        Public Const ChangedOrthogonal As Integer = 1603
        Public Const ChangedAvoidsNodes As Integer = 1604

        Public Sub New()
            MyBase.New()
            Selectable = True
        End Sub

        Private ReadOnly Property IGoLink_GoObject() As GoObject Implements IGoLink.GoObject
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Setting the same port does nothing; otherwise the link leaves the old port first,
        ''' registers as a destination link of the new one, records both ports, and reroutes once
        ''' both ends are set.
        ''' </summary>
        Public Property FromPort() As IGoPort Implements IGoLink.FromPort
            Get
                Return myFromPort
            End Get
            Set(ByVal value As IGoPort)
                Dim old As IGoPort = myFromPort
                If old Is value Then Return
                If old IsNot Nothing Then old.RemoveLink(Me)
                myFromPort = value
                If value IsNot Nothing Then value.AddDestinationLink(Me)
                Changed(ChangedFromPort, 0, old, NullRect, 0, value, NullRect)
                If value IsNot Nothing AndAlso myToPort IsNot Nothing Then UpdateRoute()
            End Set
        End Property

        ''' <summary>
        ''' The mirror of FromPort: the link becomes a source link of the new port.
        ''' </summary>
        Public Property ToPort() As IGoPort Implements IGoLink.ToPort
            Get
                Return myToPort
            End Get
            Set(ByVal value As IGoPort)
                Dim old As IGoPort = myToPort
                If old Is value Then Return
                If old IsNot Nothing Then old.RemoveLink(Me)
                myToPort = value
                If value IsNot Nothing Then value.AddSourceLink(Me)
                Changed(ChangedToPort, 0, old, NullRect, 0, value, NullRect)
                If value IsNot Nothing AndAlso myFromPort IsNot Nothing Then UpdateRoute()
            End Set
        End Property

        ''' <summary>
        ''' Nothing when there is no port or when the port is not inside any node.
        ''' </summary>
        Public ReadOnly Property FromNode() As IGoNode Implements IGoLink.FromNode
            Get
                If myFromPort Is Nothing Then Return Nothing
                Return myFromPort.Node
            End Get
        End Property

        Public ReadOnly Property ToNode() As IGoNode Implements IGoLink.ToNode
            Get
                If myToPort Is Nothing Then Return Nothing
                Return myToPort.Node
            End Get
        End Property

        ''' <summary>
        ''' From is checked first, so for a link that runs from p back to p the result is p.
        ''' </summary>
        Public Function GetOtherPort(ByVal p As IGoPort) As IGoPort Implements IGoLink.GetOtherPort
            If p Is myFromPort Then Return myToPort
            If p Is myToPort Then Return myFromPort
            Return Nothing
        End Function

        ''' <summary>
        ''' If FromNode is Nothing, passing Nothing matches the first test and returns ToNode; for a
        ''' self-loop the result is the node itself.
        ''' </summary>
        Public Function GetOtherNode(ByVal n As IGoNode) As IGoNode Implements IGoLink.GetOtherNode
            If n Is FromNode Then Return ToNode
            If n Is ToNode Then Return FromNode
            Return Nothing
        End Function

        ''' <summary>Disconnects the link from both ports.</summary>
        Public Sub Unlink() Implements IGoLink.Unlink
            FromPort = Nothing
            ToPort = Nothing
        End Sub

        Public Overridable Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF) Implements IGoLink.OnPortChanged
            ' Only bounds changes reroute; other subhints are ignored.
            If subhint = ChangedBounds Then UpdateRoute()
        End Sub

        Public Property Orthogonal() As Boolean
            Get
                Return myOrthogonal
            End Get
            Set(ByVal value As Boolean)
                If myOrthogonal <> value Then
                    myOrthogonal = value
                    ' The old value is stored as Not value, which is correct because the setter
                    ' only runs when the value changes; the link is then rerouted at once.
                    Changed(ChangedOrthogonal, 0, Not value, NullRect, 0, value, NullRect)
                    UpdateRoute()
                End If
            End Set
        End Property

        Public Property AvoidsNodes() As Boolean
            Get
                Return myAvoidsNodes
            End Get
            Set(ByVal value As Boolean)
                If myAvoidsNodes <> value Then
                    myAvoidsNodes = value
                    ' Recorded so that ChangeValue can restore it; the setter does not reroute.
                    Changed(ChangedAvoidsNodes, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Screen y grows downward, so top spots point to (0, -1); NoSpot and any spot not listed
        ''' return Empty, which tells UpdateRoute to choose a direction from the geometry.
        ''' </summary>
        Private Shared Function SpotDirection(ByVal spot As Integer) As PointF
            Select Case spot
                Case TopLeft, TopCenter, TopRight
                    Return New PointF(0, -1)
                Case BottomLeft, BottomCenter, BottomRight
                    Return New PointF(0, 1)
                Case MiddleLeft
                    Return New PointF(-1, 0)
                Case MiddleRight
                    Return New PointF(1, 0)
                Case Else
                    Return PointF.Empty
            End Select
        End Function

        ''' <summary>
        ''' Recomputes the points from the ports: a straight line, or with Orthogonal or a bezier
        ''' Style two end stubs joined by right angles or by a curve.
        ''' </summary>
        Public Overridable Sub UpdateRoute() Implements IGoRoutable.UpdateRoute
            ' Nothing happens until both ends are set, so a half-connected link keeps its old
            ' points.
            If myFromPort Is Nothing OrElse myToPort Is Nothing Then Return
            Dim fp As GoPort = TryCast(myFromPort, GoPort)
            Dim tp As GoPort = TryCast(myToPort, GoPort)
            ' A port that is not a GoPort acts as NoSpot and joins at its centre.
            Dim fromSpot As Integer = If(fp Is Nothing, NoSpot, fp.FromSpot)
            Dim toSpot As Integer = If(tp Is Nothing, NoSpot, tp.ToSpot)
            Dim fc As PointF = myFromPort.GoObject.Center
            Dim tc As PointF = myToPort.GoObject.Center
            ' Each end's point is aimed at the other port's centre, not at the other end's link
            ' point.
            Dim a As PointF = If(fp Is Nothing, fc, fp.GetLinkPoint(fromSpot, tc))
            Dim b As PointF = If(tp Is Nothing, tc, tp.GetLinkPoint(toSpot, fc))
            Dim pts As New ArrayList()
            If myOrthogonal OrElse Style = GoStrokeStyle.Bezier Then
                Dim stub As Single = 10
                Dim da As PointF = SpotDirection(fromSpot)
                Dim db As PointF = SpotDirection(toSpot)
                ' With no spot direction, the stub follows the larger gap: from a at (0,0) to b at
                ' (100,40), dx 100 is at least dy 40, so da is (1,0) and db is (-1,0); when a and
                ' b coincide, Math.Sign gives 0 and the stub has no length.
                If da.IsEmpty Then da = If(Math.Abs(b.X - a.X) >= Math.Abs(b.Y - a.Y), New PointF(Math.Sign(b.X - a.X), 0), New PointF(0, Math.Sign(b.Y - a.Y)))
                If db.IsEmpty Then db = If(Math.Abs(b.X - a.X) >= Math.Abs(b.Y - a.Y), New PointF(-Math.Sign(b.X - a.X), 0), New PointF(0, -Math.Sign(b.Y - a.Y)))
                Dim a1 As New PointF(a.X + da.X * stub, a.Y + da.Y * stub)
                Dim b1 As New PointF(b.X + db.X * stub, b.Y + db.Y * stub)
                pts.Add(a)
                pts.Add(a1)
                ' A Bezier style wins over Orthogonal and keeps just the four points a, a1, b1 and
                ' b.
                If myOrthogonal AndAlso Style <> GoStrokeStyle.Bezier Then
                    ' Continuing the example: a1 is (10,0), b1 is (90,40) and mx is 50, giving
                    ' (0,0), (10,0), (50,0), (50,40), (90,40), (100,40); when the ends leave on
                    ' different axes, one corner at (b1.X, a1.Y) joins them.
                    If da.X <> 0 Then
                        Dim mx As Single = (a1.X + b1.X) / 2
                        If db.X <> 0 Then
                            pts.Add(New PointF(mx, a1.Y))
                            pts.Add(New PointF(mx, b1.Y))
                        Else
                            pts.Add(New PointF(b1.X, a1.Y))
                        End If
                    Else
                        Dim my As Single = (a1.Y + b1.Y) / 2
                        If db.Y <> 0 Then
                            pts.Add(New PointF(a1.X, my))
                            pts.Add(New PointF(b1.X, my))
                        Else
                            pts.Add(New PointF(a1.X, b1.Y))
                        End If
                    End If
                End If
                pts.Add(b1)
                pts.Add(b)
            Else
                pts.Add(a)
                pts.Add(b)
            End If
            ' Replaces all of the stroke's points with the new route.
            SetPoints(CType(pts.ToArray(GetType(PointF)), PointF()))
        End Sub

        ''' <summary>
        ''' Port changes are reapplied through the setters, so undo and redo also move the link
        ''' between the ports' link lists.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case ChangedFromPort
                    FromPort = CType(e.GetValue(undo), IGoPort)
                Case ChangedToPort
                    ToPort = CType(e.GetValue(undo), IGoPort)
                Case ChangedOrthogonal
                    Orthogonal = CBool(e.GetValue(undo))
                Case ChangedAvoidsNodes
                    AvoidsNodes = CBool(e.GetValue(undo))
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        ''' <summary>The copy is connected once the ports' copies are known (FinishCopy).</summary>
        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' The copy starts unattached, remembers its original and is queued in env.Delayeds, so
            ' FinishCopy can attach it only after the ports have been copied.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim c As GoLink = CType(MyBase.CopyObject(env), GoLink)
            c.myFromPort = Nothing
            c.myToPort = Nothing
            c.myOriginal = Me
            env.Delayeds.Add(c)
            Return c
        End Function

        ''' <summary>
        ''' Clears myOriginal first, so a second call returns at once; an end whose port was not
        ''' copied in the same copy stays Nothing, so the copy never joins the original's ports.
        ''' </summary>
        Friend Sub FinishCopy(ByVal env As GoCopyDictionary)
            Dim orig As GoLink = myOriginal
            myOriginal = Nothing
            If orig Is Nothing Then Return
            If orig.myFromPort IsNot Nothing Then
                Dim p As IGoPort = TryCast(env(orig.myFromPort.GoObject), IGoPort)
                If p IsNot Nothing Then
                    ' Sets the fields directly instead of using the setters, so no change is
                    ' recorded and no reroute runs; the copy keeps the points the base copy gave
                    ' it.
                    myFromPort = p
                    p.AddDestinationLink(Me)
                End If
            End If
            If orig.myToPort IsNot Nothing Then
                Dim p As IGoPort = TryCast(env(orig.myToPort.GoObject), IGoPort)
                If p IsNot Nothing Then
                    myToPort = p
                    p.AddSourceLink(Me)
                End If
            End If
        End Sub

        Private myFromPort As IGoPort
        Private myToPort As IGoPort
        Private myOrthogonal As Boolean
        Private myAvoidsNodes As Boolean
        ''' <summary>
        ''' Used only between CopyObject and FinishCopy, so it is not serialized.
        ''' </summary>
        <NonSerialized()> _
        Private myOriginal As GoLink
    End Class

    ''' <summary>A link with labels: a group holding the real GoLink and label objects.</summary>
    <Serializable()> _
    Public Class GoLabeledLink
        Inherits GoGroup
        Implements IGoLink, IGoRoutable

        ''' <summary>
        ''' Every IGoLink member forwards to this child, so the ports list the inner GoLink, not the
        ''' group; GoPort.ClearLinks relies on this when it removes the parent group.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            myRealLink = New GoLink()
            Add(myRealLink)
        End Sub

        Public ReadOnly Property RealLink() As GoLink
            Get
                Return myRealLink
            End Get
        End Property

        Private ReadOnly Property IGoLink_GoObject() As GoObject Implements IGoLink.GoObject
            Get
                Return Me
            End Get
        End Property

        Public Property FromPort() As IGoPort Implements IGoLink.FromPort
            Get
                Return myRealLink.FromPort
            End Get
            Set(ByVal value As IGoPort)
                myRealLink.FromPort = value
            End Set
        End Property

        Public Property ToPort() As IGoPort Implements IGoLink.ToPort
            Get
                Return myRealLink.ToPort
            End Get
            Set(ByVal value As IGoPort)
                myRealLink.ToPort = value
            End Set
        End Property

        Public ReadOnly Property FromNode() As IGoNode Implements IGoLink.FromNode
            Get
                Return myRealLink.FromNode
            End Get
        End Property

        Public ReadOnly Property ToNode() As IGoNode Implements IGoLink.ToNode
            Get
                Return myRealLink.ToNode
            End Get
        End Property

        Public Function GetOtherPort(ByVal p As IGoPort) As IGoPort Implements IGoLink.GetOtherPort
            Return myRealLink.GetOtherPort(p)
        End Function

        Public Function GetOtherNode(ByVal n As IGoNode) As IGoNode Implements IGoLink.GetOtherNode
            Return myRealLink.GetOtherNode(n)
        End Function

        Public Sub Unlink() Implements IGoLink.Unlink
            myRealLink.Unlink()
        End Sub

        Public Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF) Implements IGoLink.OnPortChanged
            myRealLink.OnPortChanged(port, subhint, oldI, oldVal, oldRect, newI, newVal, newRect)
        End Sub

        Public Sub UpdateRoute() Implements IGoRoutable.UpdateRoute
            myRealLink.UpdateRoute()
        End Sub

        ''' <summary>
        ''' After the base copies the children, the new group takes the copy of its inner link from
        ''' env, so it forwards to its own child instead of the original's.
        ''' </summary>
        Protected Overrides Sub CopyChildren(ByVal newgroup As GoGroup, ByVal env As GoCopyDictionary)
            MyBase.CopyChildren(newgroup, env)
            CType(newgroup, GoLabeledLink).myRealLink = CType(env(myRealLink), GoLink)
        End Sub

        Private myRealLink As GoLink
    End Class

    ''' <summary>A node that holds other nodes and links.</summary>
    <Serializable()> _
    Public Class GoSubGraphBase
        Inherits GoNode

        ''' <summary>
        ''' Moves obj into the innermost subgraph holding both a and b, else into defaultLayer;
        ''' behind puts it at the back.
        ''' </summary>
        Public Shared Sub ReparentToCommonSubGraph(ByVal obj As GoObject, ByVal a As GoObject, ByVal b As GoObject, ByVal behind As Boolean, ByVal defaultLayer As GoLayer)
            ' Climbs from the common parent of a and b to the nearest GoSubGraphBase; with none
            ' found the object goes to defaultLayer, and if that is also Nothing nothing happens.
            If obj Is Nothing Then Return
            Dim common As GoObject = GoObject.FindCommonParent(a, b)
            While common IsNot Nothing AndAlso Not TypeOf common Is GoSubGraphBase
                common = common.Parent
            End While
            Dim sg As GoSubGraphBase = TryCast(common, GoSubGraphBase)
            If sg IsNot Nothing Then
                ' An object already placed there is left alone, so Add never reorders it; when
                ' behind is True, InsertAt(0) puts it at the back.
                If obj.Parent Is sg Then Return
                If behind Then sg.InsertAt(0, obj) Else sg.Add(obj)
            ElseIf defaultLayer IsNot Nothing Then
                If obj.Layer Is defaultLayer AndAlso obj.IsTopLevel Then Return
                If behind Then defaultLayer.InsertAt(0, obj) Else defaultLayer.Add(obj)
            End If
        End Sub
    End Class

End Namespace
