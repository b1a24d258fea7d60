' Holds the per-node state of a force-directed layout: a bounds rectangle, a focus offset that
' places the node's reference point inside those bounds, physics values (charge, mass, accumulated
' force), a fixed flag and two lists of incoming and outgoing links. Setting GoObject copies that
' object's bounds and derives the focus from its selection object's center. Layout code then moves
' the node through Center or Position, and CommitPosition writes the final spot back to the
' GoObject unless the node is fixed. The public members and the IGoNode/IGoPort implementations
' share the same two link lists, so the node also acts as its own single port. The neighbour and
' combined-link enumerations build a new list on every call and drop repeated entries.
Option Explicit On
Option Strict On

Imports System.Drawing

Namespace GoWeb.Layout

''' <summary>
''' A node in a <see cref="GoLayoutForceDirectedNetwork"></see>.
''' </summary>
<Serializable()> Public Class GoLayoutForceDirectedNode
    Implements IGoLayoutNetworkNode, IGoNode, IGoPort, IGoGraphPart

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A link already in the list is ignored, so repeated registration keeps one entry. Destination
    ''' links leave this node, and their ToNode is the neighbour.
    ''' </summary>
    Public Sub AddDestinationLink(ByVal destinationLink As GoLayoutForceDirectedLink)
        If Not myDestinationLinks.Contains(destinationLink) Then
            myDestinationLinks.Add(destinationLink)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same duplicate guard as AddDestinationLink. Source links arrive at this node, and
    ''' their FromNode is the neighbour.
    ''' </summary>
    Public Sub AddSourceLink(ByVal sourceLink As GoLayoutForceDirectedLink)
        If Not mySourceLinks.Contains(sourceLink) Then
            mySourceLinks.Add(sourceLink)
        End If
    End Sub

    ''' <summary>
    ''' Leaves fixed nodes and nodes without a GoObject alone, so their diagram objects keep their
    ''' current place.
    ''' </summary>
    Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
        If Not Me.IsFixed Then
            Dim g As GoObject = Me.GoObject
            If g Is Nothing Then
                Return
            End If

            ' When a separate selection object exists, the whole object is shifted so that the
            ' selection object's center lands on Center. For example, position (100,50), selection
            ' center (120,60) and Center (200,100) give a new position of (200-20, 100-10) =
            ' (180,90), which matches the focus computed in the GoObject setter.
            If g.SelectionObject IsNot Nothing AndAlso Not g.SelectionObject Is g Then
                Dim n As PointF = g.SelectionObject.Center
                Dim p As PointF = g.Position
                g.Position = New PointF(Me.Center.X - (n.X - p.X), Me.Center.Y - (n.Y - p.Y))
            Else
                ' With no distinct selection object, the object's own center is aligned with the
                ' node's Center.
                g.Center = Me.Center
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes only the first occurrence; a link that is not in the list is a no-op.
    ''' </summary>
    Public Sub DeleteDestinationLink(ByVal destinationLink As GoLayoutForceDirectedLink)
        Dim i As Integer = myDestinationLinks.IndexOf(destinationLink)
        If i <> -1 Then
            myDestinationLinks.RemoveAt(i)
        End If
    End Sub

    Public Sub DeleteSourceLink(ByVal sourceLink As GoLayoutForceDirectedLink)
        Dim i As Integer = mySourceLinks.IndexOf(sourceLink)
        If i <> -1 Then
            mySourceLinks.RemoveAt(i)
        End If
    End Sub

    ''' <summary>
    ''' These shared helpers wrap a list in the network's enumerator type and back every link and
    ''' node enumeration in this class.
    ''' </summary>
    Private Shared Function GetLinkEnumerator(ByVal a As GoLayoutForceDirectedNetwork.LinkArrayList) As GoLayoutForceDirectedNetwork.LinkEnumerator
        Return New GoLayoutForceDirectedNetwork.LinkEnumerator(a)
    End Function

    Private Shared Function GetNodeEnumerator(ByVal a As GoLayoutForceDirectedNetwork.NodeArrayList) As GoLayoutForceDirectedNetwork.NodeEnumerator
        Return New GoLayoutForceDirectedNetwork.NodeEnumerator(a)
    End Function

    ' IGoPort implementation
    Private Sub IGoPort_AddDestinationLink(ByVal l As IGoLink) Implements IGoPort.AddDestinationLink
        ' A link of any other type is silently ignored. Unlike AddDestinationLink, this interface
        ' path does no duplicate check.
        Dim link As GoLayoutForceDirectedLink = TryCast(l, GoLayoutForceDirectedLink)
        If link IsNot Nothing Then
            myDestinationLinks.Add(link)
        End If
    End Sub

    Private Sub IGoPort_AddSourceLink(ByVal l As IGoLink) Implements IGoPort.AddSourceLink
        Dim link As GoLayoutForceDirectedLink = TryCast(l, GoLayoutForceDirectedLink)
        If link IsNot Nothing Then
            mySourceLinks.Add(link)
        End If
    End Sub

    ''' <summary>
    ''' The node accepts links in either direction, and IsValidLink below accepts any target.
    ''' </summary>
    Private Function IGoPort_CanLinkFrom() As Boolean Implements IGoPort.CanLinkFrom
        Return True
    End Function

    Private Function IGoPort_CanLinkTo() As Boolean Implements IGoPort.CanLinkTo
        Return True
    End Function

    Private Sub IGoPort_ClearLinks() Implements IGoPort.ClearLinks
        ' Each link is deleted through the owning Network rather than just dropped from the lists,
        ' so Network must be set before this is called.
        For Each l As GoLayoutForceDirectedLink In Me.SourceLinks
            Me.Network.DeleteLink(l)
        Next l
        For Each l2 As GoLayoutForceDirectedLink In Me.DestinationLinks
            Me.Network.DeleteLink(l2)
        Next l2
    End Sub

    ''' <summary>
    ''' A link of another type casts to Nothing and is then looked up as Nothing in both lists.
    ''' </summary>
    Private Function IGoPort_ContainsLink(ByVal l As IGoLink) As Boolean Implements IGoPort.ContainsLink
        Dim link As GoLayoutForceDirectedLink = TryCast(l, GoLayoutForceDirectedLink)
        Return mySourceLinks.Contains(link) OrElse myDestinationLinks.Contains(link)
    End Function

    Private Function IGoPort_CopyLinksArray() As IGoLink() Implements IGoPort.CopyLinksArray
        ' The upper bound is the total count minus one, so a node with no links yields an empty
        ' array. Source links fill the front and destination links follow from index j. A link
        ' held in both lists appears twice.
        Dim la As IGoLink() = New IGoLink(myDestinationLinks.Count + mySourceLinks.Count - 1) {}
        Dim j As Integer = mySourceLinks.Count
        For i As Integer = 0 To j - 1
            la(i) = mySourceLinks(i)
        Next
        For i As Integer = 0 To myDestinationLinks.Count - 1
            la(i + j) = myDestinationLinks(i)
        Next
        Return la
    End Function

    Private Function IGoPort_IsValidLink(ByVal [to] As IGoPort) As Boolean Implements IGoPort.IsValidLink
        Return True
    End Function

    Private Sub IGoPort_OnLinkChanged(ByVal link As IGoLink, ByVal subhint As Integer, ByVal oldInt As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newInt As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF) Implements IGoPort.OnLinkChanged
    End Sub

    ''' <summary>
    ''' Removes the link from both lists because the caller does not say which side it belongs to.
    ''' </summary>
    Private Sub IGoPort_RemoveLink(ByVal l As IGoLink) Implements IGoPort.RemoveLink
        Dim link As GoLayoutForceDirectedLink = TryCast(l, GoLayoutForceDirectedLink)
        If link IsNot Nothing Then
            DeleteDestinationLink(link)
            DeleteSourceLink(link)
        End If
    End Sub

    ''' <summary>
    ''' Bounding <see cref="RectangleF">Rectangle</see> of this <see cref="GoLayoutForceDirectedNode"></see>.
    ''' </summary>
    Public Property Bounds() As RectangleF Implements IGoLayoutNetworkNode.Bounds
        Get
            Return myBounds
        End Get
        Set(ByVal value As RectangleF)
            myBounds = value
        End Set
    End Property
    ''' <summary>
    ''' The center point of this <see cref="GoLayoutForceDirectedNode"></see>.
    ''' </summary>
    Public Property Center() As PointF Implements IGoLayoutNetworkNode.Center
        Get
            ' Center is not the geometric middle but Position plus the Focus offset. For example,
            ' bounds at (180,90) with focus (20,10) give a center of (200,100).
            Dim a As RectangleF = Me.Bounds
            Return New PointF(a.X + Me.Focus.Width, Me.Bounds.Y + Me.Focus.Height)
        End Get
        Set(ByVal value As PointF)
            ' Setting Center moves the bounds and keeps the size and focus, so reading Center back
            ' returns the value just set.
            myBounds.X = value.X - Me.Focus.Width
            myBounds.Y = value.Y - Me.Focus.Height
        End Set
    End Property

    ''' <summary>
    ''' Charge, Mass, ForceX and ForceY are plain stores; nothing in this class reads them, so their
    ''' meaning comes from the layout code that sets them.
    ''' </summary>
    Public Property Charge() As Single
        Get
            Return myCharge
        End Get
        Set(ByVal value As Single)
            myCharge = value
        End Set
    End Property

    ''' <summary>
    ''' A collection of the destination <see cref="GoLayoutForceDirectedLink">Links</see> going out of this <see cref="GoLayoutForceDirectedNode"></see>.
    ''' </summary>
    Public ReadOnly Property DestinationLinks() As GoLayoutForceDirectedNetwork.LinkEnumerator
        Get
            Return GetLinkEnumerator(myDestinationLinks)
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of destination <see cref="GoLayoutForceDirectedLink">Links</see> going out of this node.
    ''' </summary>
    Public ReadOnly Property DestinationLinksCount() As Integer
        Get
            Return myDestinationLinks.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the backing list field itself, unlike the public enumerations, which wrap it or
    ''' build a new list.
    ''' </summary>
    Friend ReadOnly Property DestinationLinksList() As GoLayoutForceDirectedNetwork.LinkArrayList
        Get
            Return myDestinationLinks
        End Get
    End Property

    ''' <summary>
    ''' A collection of the <see cref="GoLayoutForceDirectedNode">Nodes</see> that this node's destination <see cref="GoLayoutForceDirectedLink">Links</see> go into.
    ''' </summary>
    Public ReadOnly Property Destinations() As GoLayoutForceDirectedNetwork.NodeEnumerator
        Get
            ' Collects distinct ToNode neighbours and skips links with no ToNode. Two links to the
            ' same node produce one entry, so the count can be lower than DestinationLinksCount.
            Dim destinationList As New GoLayoutForceDirectedNetwork.NodeArrayList()
            For Each link As GoLayoutForceDirectedLink In myDestinationLinks
                Dim n As GoLayoutForceDirectedNode = link.ToNode
                If n IsNot Nothing AndAlso Not destinationList.Contains(n) Then
                    destinationList.Add(n)
                End If
            Next link
            Return GetNodeEnumerator(destinationList)
        End Get
    End Property

    ''' <summary>
    ''' Holds the offset from the bounds' top-left corner to the node's reference point. The default
    ''' of (5,5) is the middle of the default 10x10 bounds.
    ''' </summary>
    Public Property Focus() As SizeF
        Get
            Return myFocus
        End Get
        Set(ByVal value As SizeF)
            myFocus = value
        End Set
    End Property

    Public Property ForceX() As Single
        Get
            Return myForceX
        End Get
        Set(ByVal value As Single)
            myForceX = value
        End Set
    End Property

    Public Property ForceY() As Single
        Get
            Return myForceY
        End Get
        Set(ByVal value As Single)
            myForceY = value
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="GoObject">GoObject</see> that is associated with this <see cref="GoLayoutForceDirectedNode">Node</see>. 
    ''' </summary>
    ''' <value>This must be set to some non-null value or no layout will take place.</value>
    ''' <returns>The non-null <see cref="GoObject">GoObject</see> that this Node represents.</returns>
    Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject, IGoNode.GoObject, IGoPort.GoObject
        Get
            Return myGoObject
        End Get
        Set(ByVal value As GoObject)
            ' A non-null object resets Bounds to its bounds and sets Focus to the offset from the
            ' top-left corner to the selection object's center, or to the object's own center if
            ' there is none. For example, bounds (100,50,40,20) with a selection center of
            ' (120,60) give a focus of (20,10). Assigning Nothing keeps the previous bounds and
            ' focus.
            myGoObject = value
            If Not myGoObject Is Nothing Then
                Dim center2 As PointF
                If myGoObject.SelectionObject IsNot Nothing Then
                    center2 = Me.GoObject.SelectionObject.Center
                Else
                    center2 = Me.GoObject.Center
                End If
                Me.myBounds = myGoObject.Bounds
                myFocus = New SizeF(center2.X - Me.Bounds.X, center2.Y - Me.Bounds.Y)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The height of the GoObject associated with this GoLayoutForceDirectedNode.
    ''' </summary>
    Public ReadOnly Property Height() As Single
        Get
            Return Me.Bounds.Height
        End Get
    End Property

    ''' <summary>
    ''' When this is True, CommitPosition does not move the GoObject.
    ''' </summary>
    Public Property IsFixed() As Boolean
        Get
            Return myIsFixed
        End Get
        Set(ByVal value As Boolean)
            myIsFixed = value
        End Set
    End Property

    Public ReadOnly Property Links() As GoLayoutForceDirectedNetwork.LinkEnumerator
        Get
            ' Builds the union of source and destination links, so a link held in both lists is
            ' listed once. LinksCount still counts such a link twice.
            Dim linkList As New GoLayoutForceDirectedNetwork.LinkArrayList()
            For Each link As GoLayoutForceDirectedLink In mySourceLinks
                linkList.Add(link)
            Next link
            For Each link As GoLayoutForceDirectedLink In myDestinationLinks
                If Not linkList.Contains(link) Then
                    linkList.Add(link)
                End If
            Next link
            Return GetLinkEnumerator(linkList)
        End Get
    End Property

    Public ReadOnly Property LinksCount() As Integer
        Get
            Return myDestinationLinks.Count + mySourceLinks.Count
        End Get
    End Property

    Public Property Mass() As Single
        Get
            Return myMass
        End Get
        Set(ByVal value As Single)
            myMass = value
        End Set
    End Property

    ''' <summary>
    ''' This is the owning network, which ClearLinks uses to delete links.
    ''' </summary>
    Public Property Network() As GoLayoutForceDirectedNetwork
        Get
            Return myNetwork
        End Get
        Set(ByVal value As GoLayoutForceDirectedNetwork)
            myNetwork = value
        End Set
    End Property

    Public ReadOnly Property Nodes() As GoLayoutForceDirectedNetwork.NodeEnumerator
        Get
            ' Lists distinct neighbours: the FromNode of each source link first, then the ToNode
            ' of each destination link. Each node appears once, and Nothing is skipped.
            Dim nodeList As New GoLayoutForceDirectedNetwork.NodeArrayList()
            For Each link As GoLayoutForceDirectedLink In mySourceLinks
                Dim n As GoLayoutForceDirectedNode = link.FromNode
                If n IsNot Nothing AndAlso Not nodeList.Contains(n) Then
                    nodeList.Add(n)
                End If
            Next link
            For Each link2 As GoLayoutForceDirectedLink In myDestinationLinks
                Dim n2 As GoLayoutForceDirectedNode = link2.ToNode
                If n2 IsNot Nothing AndAlso Not nodeList.Contains(n2) Then
                    nodeList.Add(n2)
                End If
            Next link2
            Return GetNodeEnumerator(nodeList)
        End Get
    End Property

    ' IGoNode implementation
    Private ReadOnly Property IGoNode_DestinationLinks() As IEnumerable Implements IGoNode.DestinationLinks
        Get
            Return GetLinkEnumerator(myDestinationLinks)
        End Get
    End Property

    Private ReadOnly Property IGoNode_Destinations() As IEnumerable Implements IGoNode.Destinations
        Get
            Return Me.Destinations
        End Get
    End Property

    Private ReadOnly Property IGoNode_Links() As IEnumerable Implements IGoNode.Links
        Get
            Return Me.Links
        End Get
    End Property

    Private ReadOnly Property IGoNode_Nodes() As IEnumerable Implements IGoNode.Nodes
        Get
            Return Me.Nodes
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, since the node serves as its own port (see IGoPort_Node) rather than
    ''' holding a port collection.
    ''' </summary>
    Private ReadOnly Property IGoNode_Ports() As IEnumerable Implements IGoNode.Ports
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IGoNode_SourceLinks() As IEnumerable Implements IGoNode.SourceLinks
        Get
            Return GetLinkEnumerator(mySourceLinks)
        End Get
    End Property

    Private ReadOnly Property IGoNode_Sources() As IEnumerable Implements IGoNode.Sources
        Get
            Return Me.Sources
        End Get
    End Property

    Private ReadOnly Property IGoPort_DestinationLinks() As IEnumerable Implements IGoPort.DestinationLinks
        Get
            Return GetLinkEnumerator(myDestinationLinks)
        End Get
    End Property

    Private ReadOnly Property IGoPort_DestinationLinksCount() As Integer Implements IGoPort.DestinationLinksCount
        Get
            Return myDestinationLinks.Count
        End Get
    End Property

    Private ReadOnly Property IGoPort_Links() As IEnumerable Implements IGoPort.Links
        Get
            ' Builds the same de-duplicated union as Links, using index loops over the two lists.
            Dim a As New GoLayoutForceDirectedNetwork.LinkArrayList()
            Dim i As Integer = 0
            While i < mySourceLinks.Count
                Dim l As GoLayoutForceDirectedLink = mySourceLinks(i)
                a.Add(l)
                i += 1
            End While
            i = 0
            While i < myDestinationLinks.Count
                Dim l As GoLayoutForceDirectedLink = myDestinationLinks(i)
                If Not a.Contains(l) Then
                    a.Add(l)
                End If
                i += 1
            End While
            Return New GoLayoutForceDirectedNetwork.LinkEnumerator(a)
        End Get
    End Property

    Private ReadOnly Property IGoPort_LinksCount() As Integer Implements IGoPort.LinksCount
        Get
            Return myDestinationLinks.Count + mySourceLinks.Count
        End Get
    End Property

    Private ReadOnly Property IGoPort_Node() As IGoNode Implements IGoPort.Node
        Get
            ' As its own port, the node reports itself as the port's node.
            Return Me
        End Get
    End Property

    Private ReadOnly Property IGoPort_SourceLinks() As IEnumerable Implements IGoPort.SourceLinks
        Get
            Return GetLinkEnumerator(mySourceLinks)
        End Get
    End Property

    Private ReadOnly Property IGoPort_SourceLinksCount() As Integer Implements IGoPort.SourceLinksCount
        Get
            Return mySourceLinks.Count
        End Get
    End Property

    ' end of IGoPort implementation

    ''' <summary>
    ''' The point at which the node bounds begin.
    ''' </summary>
    ''' <seealso cref="Width"></seealso>
    ''' <seealso cref="Bounds"></seealso>
    ''' <seealso cref="Center"></seealso>
    ''' <seealso cref="Height"></seealso>
    Public Property Position() As PointF
        Get
            ' Returns the top-left corner of the bounds, independent of Focus.
            Dim a As RectangleF = Me.Bounds
            Return New PointF(a.X, Me.Bounds.Y)
        End Get
        Set(ByVal value As PointF)
            ' Moves the bounds without changing their size, so Center shifts by the same amount.
            myBounds.X = value.X
            myBounds.Y = value.Y
        End Set
    End Property

    ''' <summary>
    ''' The size of the node.
    ''' </summary>
    ''' <seealso cref="Width"></seealso>
    ''' <seealso cref="Height"></seealso>
    Public ReadOnly Property Size() As SizeF Implements IGoLayoutNetworkNode.Size
        Get
            Return New SizeF(myBounds.Width, myBounds.Height)
        End Get
    End Property

    Public ReadOnly Property SourceLinks() As GoLayoutForceDirectedNetwork.LinkEnumerator
        Get
            Return GetLinkEnumerator(mySourceLinks)
        End Get
    End Property

    Public ReadOnly Property SourceLinksCount() As Integer
        Get
            Return mySourceLinks.Count
        End Get
    End Property

    ''' <summary>
    ''' Like DestinationLinksList, this exposes the backing field instead of a new list.
    ''' </summary>
    Friend ReadOnly Property SourceLinksList() As GoLayoutForceDirectedNetwork.LinkArrayList
        Get
            Return mySourceLinks
        End Get
    End Property

    Public ReadOnly Property Sources() As GoLayoutForceDirectedNetwork.NodeEnumerator
        Get
            ' Collects distinct FromNode neighbours and skips links with no FromNode.
            Dim sourceList As New GoLayoutForceDirectedNetwork.NodeArrayList
            For Each link As GoLayoutForceDirectedLink In mySourceLinks
                Dim n As GoLayoutForceDirectedNode = link.FromNode
                If (Not n Is Nothing) AndAlso (Not sourceList.Contains(n)) Then
                    sourceList.Add(n)
                End If
            Next link
            Return GetNodeEnumerator(sourceList)
        End Get
    End Property

    ''' <summary>
    ''' This value is stored and returned unchanged; this class never interprets it.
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
    ''' Holds arbitrary caller data, which this class only stores.
    ''' </summary>
    Public Property UserObject() As Object Implements Layout.IGoLayoutNetworkNode.UserObject
        Get
            Return myNodeUserData
        End Get
        Set(ByVal value As Object)
            myNodeUserData = value
        End Set
    End Property

    ''' <summary>
    ''' The width of the GoObject associated with this GoLayoutForceDirectedNode.
    ''' </summary>
    Public ReadOnly Property Width() As Single
        Get
            Return Me.Bounds.Width
        End Get
    End Property


    ''' <summary>
    ''' Until a GoObject is assigned, the node is a 10x10 square at the origin whose focus is its
    ''' middle.
    ''' </summary>
    Private myBounds As RectangleF = New RectangleF(0.0F, 0.0F, 10.0F, 10.0F)
    Private myCharge As Single
    Private myDestinationLinks As New GoLayoutForceDirectedNetwork.LinkArrayList()
    Private myFlags As Integer
    Private myFocus As SizeF = New SizeF(5.0F, 5.0F)
    Private myForceX As Single
    Private myForceY As Single
    Private myGoObject As GoObject
    Private myIsFixed As Boolean
    Private myMass As Single
    Private myNetwork As GoLayoutForceDirectedNetwork
    Private myNodeUserData As Object
    Private mySourceLinks As New GoLayoutForceDirectedNetwork.LinkArrayList()
End Class

End Namespace
