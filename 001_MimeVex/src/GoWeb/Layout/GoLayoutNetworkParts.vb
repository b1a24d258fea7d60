Imports System.Drawing

Namespace GoWeb.Layout

    Public Interface IGoLayoutNetwork
        Function AddLink(ByVal link As IGoLink) As IGoLayoutNetworkLink
        Function AddNode(ByVal node As GoObject) As IGoLayoutNetworkNode
        Function FindLink(ByVal obj As GoObject) As IGoLayoutNetworkLink
        Function FindNode(ByVal node As GoObject) As IGoLayoutNetworkNode
        ReadOnly Property Links() As IEnumerable
        ReadOnly Property Nodes() As IEnumerable
        Property Layout() As GoLayoutTree
    End Interface

    Public Interface IGoLayoutNetworkNode
        Inherits IGoGraphPart
        Property Bounds() As RectangleF
        Property Center() As PointF
        ReadOnly Property Size() As SizeF
    End Interface

    Public Interface IGoLayoutNetworkLink
        Inherits IGoGraphPart
        Sub Unlink()
        ReadOnly Property Stroke() As GoStroke
    End Interface

    Public Delegate Sub GoLayoutProgressEventHandler(ByVal sender As Object, ByVal e As GoLayoutProgressEventArgs)

    Public Enum GoLayoutTreeArrangement
        Vertical = 0
        Horizontal = 1
        FixedRoots = 2
    End Enum

    Public Enum GoLayoutTreePath
        Destination = 0
        Source = 1
    End Enum

    Public Enum GoLayoutTreeStyle
        Layered = 0
        LastParents = 1
        Alternating = 2
    End Enum

    Public Enum GoLayoutTreeSorting
        Forwards = 0
        Reverse = 1
        Ascending = 2
        Descending = 3
    End Enum

    Public Enum GoLayoutTreeAlignment
        CenterSubtrees = 0
        CenterChildren = 1
        Start = 2
        [End] = 3
    End Enum

    Public Enum GoLayoutTreeCompaction
        None = 0
        Block = 1
    End Enum

    ''' <summary>A node of a GoLayoutNetwork: a diagram object with a position to commit.</summary>
    <Serializable()> _
    Public Class GoLayoutNetworkNode
        Implements IGoLayoutNetworkNode

        Public Sub New()
        End Sub

        Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject
            Get
                Return myGoObject
            End Get
            Set(ByVal value As GoObject)
                myGoObject = value
                If value IsNot Nothing Then
                    Dim so As GoObject = If(value.SelectionObject, value)
                    myBounds = so.Bounds
                End If
            End Set
        End Property

        Public Property Network() As GoLayoutNetwork
            Get
                Return myNetwork
            End Get
            Set(ByVal value As GoLayoutNetwork)
                myNetwork = value
            End Set
        End Property

        ''' <summary>
        ''' Each link is added to this list at most once: a link already present is ignored, so
        ''' repeated adds cannot double-count it. The Contains check scans the whole list.
        ''' </summary>
        Public Sub AddSourceLink(ByVal link As GoLayoutNetworkLink)
            If Not mySourceLinks.Contains(link) Then mySourceLinks.Add(link)
        End Sub

        ''' <summary>
        ''' Same once-only rule as AddSourceLink, applied to the destination list.
        ''' </summary>
        Public Sub AddDestinationLink(ByVal link As GoLayoutNetworkLink)
            If Not myDestinationLinks.Contains(link) Then myDestinationLinks.Add(link)
        End Sub

        ''' <summary>
        ''' IndexOf finds the first matching entry, and only that entry is removed. A link that is
        ''' not in the list is ignored rather than raising an error.
        ''' </summary>
        Public Sub DeleteSourceLink(ByVal link As GoLayoutNetworkLink)
            Dim i As Integer = mySourceLinks.IndexOf(link)
            If i >= 0 Then mySourceLinks.RemoveAt(i)
        End Sub

        ''' <summary>
        ''' Mirrors DeleteSourceLink for the destination list. A link that is absent leaves the list
        ''' unchanged.
        ''' </summary>
        Public Sub DeleteDestinationLink(ByVal link As GoLayoutNetworkLink)
            Dim i As Integer = myDestinationLinks.IndexOf(link)
            If i >= 0 Then myDestinationLinks.RemoveAt(i)
        End Sub

        ''' <summary>
        ''' Hands out the node's own list rather than a wrapper, so changes made through it change
        ''' this node's links directly.
        ''' </summary>
        Friend ReadOnly Property SourceLinksList() As GoLayoutNetwork.LinkArrayList
            Get
                Return mySourceLinks
            End Get
        End Property

        Friend ReadOnly Property DestinationLinksList() As GoLayoutNetwork.LinkArrayList
            Get
                Return myDestinationLinks
            End Get
        End Property

        ''' <summary>
        ''' Each read builds a fresh LinkEnumerator over mySourceLinks. Callers can enumerate it
        ''' without reaching the list's Add and Remove methods.
        ''' </summary>
        Public ReadOnly Property SourceLinks() As GoLayoutNetwork.LinkEnumerator
            Get
                Return New GoLayoutNetwork.LinkEnumerator(mySourceLinks)
            End Get
        End Property

        Public ReadOnly Property DestinationLinks() As GoLayoutNetwork.LinkEnumerator
            Get
                Return New GoLayoutNetwork.LinkEnumerator(myDestinationLinks)
            End Get
        End Property

        Public Property Bounds() As RectangleF Implements IGoLayoutNetworkNode.Bounds
            Get
                Return myBounds
            End Get
            Set(ByVal value As RectangleF)
                myBounds = value
            End Set
        End Property

        Public Property Center() As PointF Implements IGoLayoutNetworkNode.Center
            Get
                ' The centre is derived from the bounds. For example, X=10, Y=20, Width=100 and
                ' Height=40 give (10+50, 20+20) = (60, 40).
                Return New PointF(myBounds.X + myBounds.Width / 2, myBounds.Y + myBounds.Height / 2)
            End Get
            Set(ByVal value As PointF)
                ' Setting the centre moves the origin and keeps the size. Centre (60, 40) with
                ' Width 100 and Height 40 puts X back at 10 and Y at 20.
                myBounds.X = value.X - myBounds.Width / 2
                myBounds.Y = value.Y - myBounds.Height / 2
            End Set
        End Property

        Public ReadOnly Property Size() As SizeF Implements IGoLayoutNetworkNode.Size
            Get
                Return myBounds.Size
            End Get
        End Property

        ''' <summary>
        ''' Moves GoObject so that its selection object's centre lands on Center.
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
            ' Without a diagram object there is nothing to move, so the call does nothing.
            Dim obj As GoObject = myGoObject
            If obj Is Nothing Then Return
            ' When the selection object is a separate part, the offset between its centre and the
            ' object's Position is kept. For example, Position (0,0), selection centre (30,10) and
            ' network Center (200,100) give a new Position of (170,90). That lands the selection
            ' centre on (200,100).
            If obj.SelectionObject IsNot Nothing AndAlso obj.SelectionObject IsNot obj Then
                Dim selCenter As PointF = obj.SelectionObject.Center
                Dim objPos As PointF = obj.Position
                obj.Position = New PointF(Center.X - (selCenter.X - objPos.X), Center.Y - (selCenter.Y - objPos.Y))
            Else
                ' With no distinct selection object, the object's own centre is the one the bounds
                ' were taken from. It can therefore be set directly.
                obj.Center = Center
            End If
        End Sub

        Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
            Get
                Return myUserFlags
            End Get
            Set(ByVal value As Integer)
                myUserFlags = value
            End Set
        End Property

        Public Property UserObject() As Object Implements IGoGraphPart.UserObject
            Get
                Return myUserObject
            End Get
            Set(ByVal value As Object)
                myUserObject = value
            End Set
        End Property

        Private myGoObject As GoObject
        Private myNetwork As GoLayoutNetwork
        ''' <summary>
        ''' Working geometry that layout code reads and changes. The diagram object does not move
        ''' until CommitPosition copies it back.
        ''' </summary>
        Private myBounds As RectangleF
        Private mySourceLinks As New GoLayoutNetwork.LinkArrayList()
        Private myDestinationLinks As New GoLayoutNetwork.LinkArrayList()
        Private myUserFlags As Integer
        Private myUserObject As Object
    End Class

    ''' <summary>A link of a GoLayoutNetwork between two network nodes.</summary>
    <Serializable()> _
    Public Class GoLayoutNetworkLink
        Implements IGoLayoutNetworkLink

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Unlike the node's setter, assigning the object here records no geometry; only the
        ''' reference is stored.
        ''' </summary>
        Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject
            Get
                Return myGoObject
            End Get
            Set(ByVal value As GoObject)
                myGoObject = value
            End Set
        End Property

        Public Property FromNode() As GoLayoutNetworkNode
            Get
                Return myFromNode
            End Get
            Set(ByVal value As GoLayoutNetworkNode)
                myFromNode = value
            End Set
        End Property

        Public Property ToNode() As GoLayoutNetworkNode
            Get
                Return myToNode
            End Get
            Set(ByVal value As GoLayoutNetworkNode)
                myToNode = value
            End Set
        End Property

        Public Property Network() As GoLayoutNetwork
            Get
                Return myNetwork
            End Get
            Set(ByVal value As GoLayoutNetwork)
                myNetwork = value
            End Set
        End Property

        ''' <summary>Swaps the ends; the network keeps the nodes' link lists in step.</summary>
        Public Sub ReverseLink()
            ' Only the two end fields are exchanged. The nodes' source and destination lists are
            ' not touched by this method.
            Dim f As GoLayoutNetworkNode = myFromNode
            myFromNode = myToNode
            myToNode = f
        End Sub

        ''' <summary>
        ''' Empty here, so committing a link moves nothing; a subclass can override it.
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
        End Sub

        Public Sub Unlink() Implements IGoLayoutNetworkLink.Unlink
            ' A link that belongs to no network is left alone. Otherwise the network's DeleteLink
            ' does the removal.
            If myNetwork IsNot Nothing Then myNetwork.DeleteLink(Me)
        End Sub

        Public Overridable ReadOnly Property Stroke() As GoStroke Implements IGoLayoutNetworkLink.Stroke
            Get
                ' A plain stroke is its own stroke. A labeled link yields its RealLink, and any
                ' other object, or none, yields Nothing.
                If TypeOf myGoObject Is GoStroke Then Return CType(myGoObject, GoStroke)
                If TypeOf myGoObject Is GoLabeledLink Then Return DirectCast(myGoObject, GoLabeledLink).RealLink
                Return Nothing
            End Get
        End Property

        Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
            Get
                Return myUserFlags
            End Get
            Set(ByVal value As Integer)
                myUserFlags = value
            End Set
        End Property

        Public Property UserObject() As Object Implements IGoGraphPart.UserObject
            Get
                Return myUserObject
            End Get
            Set(ByVal value As Object)
                myUserObject = value
            End Set
        End Property

        Private myGoObject As GoObject
        Private myFromNode As GoLayoutNetworkNode
        Private myToNode As GoLayoutNetworkNode
        Private myNetwork As GoLayoutNetwork
        Private myUserFlags As Integer
        Private myUserObject As Object
    End Class

End Namespace
