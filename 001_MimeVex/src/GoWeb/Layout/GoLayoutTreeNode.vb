' Represents one vertex of a tree-layout network. It holds a rectangle and a focus offset that
' together define its Center, its own tree layout settings, and two lists of links: one leading in
' from source nodes and one leading out to destination nodes. The node acts as both node and port,
' so the IGoNode and IGoPort members read the same two lists. The Sources, Destinations, Nodes and
' Links views are rebuilt as fresh, duplicate-free lists on every read. Assigning GoObject
' captures that object's bounds and the focus of its selection object; layout code then moves
' Center, and CommitPosition writes the result back onto the GoObject. Boolean options are packed
' as bits into InternalFlags, which CopyInheritedPropertiesFrom copies whole along with the other
' settings.
Imports System.Drawing

Namespace GoWeb.Layout

''' <summary>
''' Marked serializable, so every field takes part when a node is serialized, including the links,
''' network, parent and GoObject references, since none is marked otherwise.
''' </summary>
<Serializable()>  _
Public Class GoLayoutTreeNode
    Implements IGoLayoutNetworkNode, IGoNode, IGoPort, IGoGraphPart

    ''' <summary>
    ''' Starts every node as a 10 by 10 box at the origin with its focus at the box centre, so
    ''' Center reads (5, 5) before any GoObject is assigned.
    ''' </summary>
    Public Sub New()
        Me.myFocus = New SizeF(5, 5)
        Me.myBounds = New RectangleF(0, 0, 10, 10)
        Me.mySourceLinks = New GoLayoutTreeNetwork.LinkArrayList()
        Me.myDestinationLinks = New GoLayoutTreeNetwork.LinkArrayList()
        ' Uses the shared zero-length array rather than Nothing, so ChildrenCount returns 0 for a
        ' leaf without allocating a new array per node.
        Me.myChildren = GoLayoutTreeNode.NoChildren
        ' CopyInheritedPropertiesFrom later passes this same comparer instance by reference from
        ' node to node.
        Me.myComparer = GoLayoutTree.AlphabeticNodeTextComparer
        Me.myAlignment = GoLayoutTreeAlignment.CenterChildren
        ' These spacing, row and comment defaults are the settings that
        ' CopyInheritedPropertiesFrom propagates, so a node that copies from another overwrites
        ' all of them.
        Me.myNodeSpacing = 20
        Me.myLayerSpacing = 50
        Me.myCompaction = GoLayoutTreeCompaction.Block
        Me.myRowSpacing = 25
        Me.myRowIndent = 10
        Me.myCommentSpacing = 10
        Me.myCommentMargin = 20

    End Sub 'New

#Region "Inheritable Virtual Method" ' CommitPosition, CopyInheritedPropertiesFrom

    ''' <summary>
    ''' This method might be overridden to offset the GoObject by the difference between GoLayout Network node's Center and
    ''' the position of the GoObject, origin by default.
    ''' </summary>
    Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
        Dim obj As GoObject = Me.GoObject

        ' A node without a GoObject keeps its computed position only in Bounds, and nothing is
        ' written back.
        If obj IsNot Nothing Then
            ' When the selection object is a distinct sub-object, the node's Center stands for
            ' that part's centre, so the whole object is shifted by the part's offset from the
            ' object's Position. Example: Center (300, 200), part centre (50, 30) and Position
            ' (10, 20) give an offset of (40, 10) and a new Position of (260, 190).
            If obj.SelectionObject IsNot Nothing AndAlso obj.SelectionObject IsNot obj Then
                Dim selCenter As PointF = obj.SelectionObject.Center
                Dim objPos As PointF = obj.Position
                obj.Position = New PointF(Me.Center.X - (selCenter.X - objPos.X), Me.Center.Y - (selCenter.Y - objPos.Y))

            Else
                ' With no separate selection object, the object's own centre is placed on the
                ' node's Center.
                obj.Center = Me.Center
            End If
        End If

    End Sub 'CommitPosition

    ''' <summary>
    ''' Copies the layout settings of another tree node to this node.
    ''' </summary>
    ''' <param name="n"></param>
    Public Overridable Sub CopyInheritedPropertiesFrom(ByVal n As GoLayoutTreeNode)

        ' InternalFlags is copied whole, so Initialized, SetsPortSpot, SetsChildPortSpot and the
        ' three Friend routing bits all take the other node's values at once. No property below
        ' touches the flags, so their order does not matter. Links, children, bounds, focus,
        ' parent, level and user data are not copied.
        Me.InternalFlags = n.InternalFlags
        Me.Sorting = n.Sorting
        Me.Comparer = n.Comparer
        Me.Angle = n.Angle
        Me.Alignment = n.Alignment
        Me.NodeIndent = n.NodeIndent
        Me.NodeSpacing = n.NodeSpacing
        Me.LayerSpacing = n.LayerSpacing
        Me.Compaction = n.Compaction
        Me.BreadthLimit = n.BreadthLimit
        Me.RowSpacing = n.RowSpacing
        Me.RowIndent = n.RowIndent
        Me.CommentSpacing = n.CommentSpacing
        Me.CommentMargin = n.CommentMargin
        ' Port spots are plain integers copied as they are; the matching SetsPortSpot and
        ' SetsChildPortSpot bits already arrived with InternalFlags.
        Me.PortSpot = n.PortSpot
        Me.ChildPortSpot = n.ChildPortSpot

    End Sub 'CopyInheritedPropertiesFrom

#End Region ' Inheritable Virtual Method: CommitPosition, CopyInheritedPropertiesFrom

#Region "IGoNode" ' Destinations Sources Links Nodes

    ' IGoNode methods

    Public Sub AddDestinationLink(ByVal destinationLink As GoLayoutTreeLink)
        ' Ignores a link that is already present, so adding the same link twice leaves one entry.
        ' The IGoPort overload below adds without this check.
        If Not Me.myDestinationLinks.Contains(destinationLink) Then
            Me.myDestinationLinks.Add(destinationLink)
        End If
    End Sub 'AddDestinationLink

    Public Sub AddSourceLink(ByVal sourceLink As GoLayoutTreeLink)
        ' Same duplicate guard as AddDestinationLink, applied to the incoming list whose FromNode
        ' values make up Sources.
        If Not Me.mySourceLinks.Contains(sourceLink) Then
            Me.mySourceLinks.Add(sourceLink)
        End If
    End Sub 'AddSourceLink

    Public Sub DeleteDestinationLink(ByVal destinationLink As GoLayoutTreeLink)
        ' Removes only the first matching entry. A link that is not in the list is ignored rather
        ' than raising an error.
        Dim i As Integer = Me.myDestinationLinks.IndexOf(destinationLink)
        If i <> -1 Then
            Me.myDestinationLinks.RemoveAt(i)
        End If
    End Sub 'DeleteDestinationLink

    Public Sub DeleteSourceLink(ByVal sourceLink As GoLayoutTreeLink)
        ' Same first-match removal as DeleteDestinationLink, applied to the incoming list.
        Dim i As Integer = Me.mySourceLinks.IndexOf(sourceLink)
        If i <> -1 Then
            Me.mySourceLinks.RemoveAt(i)
        End If
    End Sub 'DeleteSourceLink

    ''' <summary>
    ''' Hands the given list itself to a new enumerator. Callers pass either one of the node's own
    ''' lists or a list freshly built for that read.
    ''' </summary>
    Private Function GetLinkEnumerator(ByVal a As GoLayoutTreeNetwork.LinkArrayList) As GoLayoutTreeNetwork.LinkEnumerator
        Return New GoLayoutTreeNetwork.LinkEnumerator(a)
    End Function 'GetLinkEnumerator

    Private Function GetNodeEnumerator(ByVal a As GoLayoutTreeNetwork.NodeArrayList) As GoLayoutTreeNetwork.NodeEnumerator
        Return New GoLayoutTreeNetwork.NodeEnumerator(a)
    End Function 'GetNodeEnumerator

#End Region ' IGoNode, IGoPort

#Region "IGoPort implementations" ' Destinations Sources Links Nodes & ... 

    ''' <summary>
    ''' Accepts any IGoLink but records only GoLayoutTreeLink instances; other link types are
    ''' dropped. No duplicate check is made here.
    ''' </summary>
    Private Sub AddDestinationLink(ByVal l As IGoLink) Implements IGoPort.AddDestinationLink
        Dim link As GoLayoutTreeLink = TryCast(l, GoLayoutTreeLink)
        If link IsNot Nothing Then
            Me.myDestinationLinks.Add(link)
        End If
    End Sub 'IGoPort.AddDestinationLink

    Private Sub AddSourceLink(ByVal l As IGoLink) Implements IGoPort.AddSourceLink
        Dim link As GoLayoutTreeLink = TryCast(l, GoLayoutTreeLink)
        If link IsNot Nothing Then
            Me.mySourceLinks.Add(link)
        End If
    End Sub 'IGoPort.AddSourceLink

    ''' <summary>
    ''' Both link directions are allowed, and IsValidLink likewise accepts any target port.
    ''' </summary>
    Private Function CanLinkFrom() As Boolean Implements IGoPort.CanLinkFrom
        Return True
    End Function 'IGoPort.CanLinkFrom

    Private Function CanLinkTo() As Boolean Implements IGoPort.CanLinkTo
        Return True
    End Function 'IGoPort.CanLinkTo

    Private Sub ClearLinks() Implements IGoPort.ClearLinks
        ' Hands each link to the owning network for deletion, incoming links first and then
        ' outgoing ones. Network must be set whenever the node has links, or the call fails on a
        ' null reference.
        Dim enm As GoLayoutTreeNetwork.LinkEnumerator = Me.SourceLinks

        For Each link As GoLayoutTreeLink In enm
            Me.Network.DeleteLink(link)
        Next
        enm = Me.DestinationLinks

        For Each link As GoLayoutTreeLink In enm
            Me.Network.DeleteLink(link)
        Next

    End Sub 'IGoPort.ClearLinks

    Private Function ContainsLink(ByVal l As IGoLink) As Boolean Implements IGoPort.ContainsLink
        ' Both lists are tested, so a link is found whichever end of it this node is. The argument
        ' goes through CType, so it must be a GoLayoutTreeLink or Nothing.
        Return Me.mySourceLinks.Contains(CType(l, GoLayoutTreeLink)) OrElse Me.myDestinationLinks.Contains(CType(l, GoLayoutTreeLink))
    End Function 'IGoPort.ContainsLink

    ' source links first, then destination links
    Private Function CopyLinksArray() As IGoLink() Implements IGoPort.CopyLinksArray

        ' Sizes the array to both lists together with no de-duplication, so a link held in both
        ' lists appears twice. With no links, size is 0 and New IGoLink(-1) {} yields an empty
        ' array.
        Dim size As Integer = Me.myDestinationLinks.Count + Me.mySourceLinks.Count
        Dim result As IGoLink() = New IGoLink(size - 1) {}
        Dim src As Integer = Me.mySourceLinks.Count
        Dim nx As Integer = 0

        ' Example: 2 source links and 3 destination links give a 5-element array, with the sources
        ' at indexes 0 and 1 and the destinations, shifted by src, at 2 through 4.
        While nx < src
            result(nx) = mySourceLinks(nx)
            nx += 1
        End While
        nx = 0

        While nx < Me.myDestinationLinks.Count
            result(nx + src) = myDestinationLinks(nx)
            nx += 1
        End While

        Return result

    End Function 'IGoPort.CopyLinksArray

    Private Function IsValidLink(ByVal [to] As IGoPort) As Boolean Implements IGoPort.IsValidLink
        Return True
    End Function 'IGoPort.IsValidLink

    Private Sub OnLinkChanged(ByVal link As IGoLink, ByVal subhint As Integer, ByVal oldInt As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newInt As Integer, ByVal newVal As Object, ByVal newRect As RectangleF) Implements IGoPort.OnLinkChanged
    End Sub 'IGoPort.OnLinkChanged

    ''' <summary>
    ''' Removes the link from both lists, so it is dropped whether this node was its source end, its
    ''' destination end, or both.
    ''' </summary>
    Private Sub RemoveLink(ByVal l As IGoLink) Implements IGoPort.RemoveLink
        Dim link As GoLayoutTreeLink = TryCast(l, GoLayoutTreeLink)
        If link IsNot Nothing Then
            Me.DeleteDestinationLink(link)
            Me.DeleteSourceLink(link)
        End If
    End Sub 'IGoPort.RemoveLink

#End Region ' IGoPort implementations

#Region "Properties" ' Alignment
    Public Property Alignment() As GoLayoutTreeAlignment
        Get
            Return Me.myAlignment
        End Get
        Set(ByVal value As GoLayoutTreeAlignment)
            Me.myAlignment = value
        End Set
    End Property 'Alignment

    Private myAlignment As GoLayoutTreeAlignment
    ' Angle
    Public Property Angle() As Single
        Get
            Return Me.myAngle
        End Get
        Set(ByVal value As Single)
            Me.myAngle = value
        End Set
    End Property 'Angle

    Private myAngle As Single
    ''' <summary>
    ''' Setting Bounds replaces position and size together but leaves Focus unchanged, so Center
    ''' keeps the same offset from the corner. Center and Position both read and write this one
    ''' field.
    ''' </summary>
    Public Property Bounds() As RectangleF Implements IGoLayoutNetworkNode.Bounds
        Get
            Return Me.myBounds
        End Get
        Set(ByVal value As RectangleF)
            Me.myBounds = value
        End Set
    End Property 'Bounds

    ' Breadth
    Public Property BreadthLimit() As Single
        Get
            Return Me.myBreadthLimit
        End Get
        Set(ByVal value As Single)
            Me.myBreadthLimit = value
        End Set
    End Property 'BreadthLimit

    ' Position
    Public Property Center() As PointF Implements IGoLayoutNetworkNode.Center
        Get
            ' Center is the top-left corner plus the Focus offset, not necessarily the geometric
            ' middle. Example: Bounds at (100, 40) with Focus (30, 15) gives Center (130, 55).
            Dim rect As RectangleF = Me.Bounds

            Return New PointF(rect.X + Me.Focus.Width, Me.Bounds.Y + Me.Focus.Height)
        End Get
        Set(ByVal value As PointF)
            ' Writes the field directly, because the Bounds property returns a copy of the
            ' structure. Only the corner moves, and Width, Height and Focus are kept, so reading
            ' Center back returns the value just set. Setting (200, 100) with Focus (30, 15) puts
            ' the corner at (170, 85).
            Me.myBounds.X = value.X - Me.Focus.Width
            Me.myBounds.Y = value.Y - Me.Focus.Height
        End Set
    End Property 'Center

    Private myBounds As RectangleF
    ' Port
    Public Property ChildPortSpot() As Integer
        Get
            Return Me.myChildPortSpot
        End Get
        Set(ByVal value As Integer)
            Me.myChildPortSpot = value
        End Set
    End Property 'ChildPortSpot

    ' Network
    Public Property Children() As GoLayoutTreeNode()
        Get
            Return Me.myChildren
        End Get
        Set(ByVal value As GoLayoutTreeNode())
            Me.myChildren = value
        End Set
    End Property 'Children

    ''' <summary>
    ''' Reads the length of whatever array Children holds, which is 0 for the shared empty default.
    ''' It fails if Children has been set to Nothing.
    ''' </summary>
    Public ReadOnly Property ChildrenCount() As Integer
        Get
            Return Me.Children.Length
        End Get
    End Property 'ChildrenCount

    Public Property CommentMargin() As Single
        Get
            Return Me.myCommentMargin
        End Get
        Set(ByVal value As Single)
            Me.myCommentMargin = value
        End Set
    End Property 'CommentMargin

    Public Property Comments() As IGoCollection
        Get
            Return Me.myComments
        End Get
        Set(ByVal value As IGoCollection)
            Me.myComments = value
        End Set
    End Property 'Comments

    Public Property CommentSpacing() As Single
        Get
            Return Me.myCommentSpacing
        End Get
        Set(ByVal value As Single)
            Me.myCommentSpacing = value
        End Set
    End Property 'CommentSpacing

    Public Property Compaction() As GoLayoutTreeCompaction
        Get
            Return Me.myCompaction
        End Get
        Set(ByVal value As GoLayoutTreeCompaction)
            Me.myCompaction = value
        End Set
    End Property 'Compaction

    Public Property Comparer() As IComparer
        Get
            Return Me.myComparer
        End Get
        Set(ByVal value As IComparer)
            Me.myComparer = value
        End Set
    End Property 'Comparer

    ' TreeNetwork
    Public Property DescendentCount() As Integer
        Get
            Return Me.myDescendentCount
        End Get
        Set(ByVal value As Integer)
            Me.myDescendentCount = value
        End Set
    End Property 'DescendentCount

    Private myDescendentCount As Integer
    ''' <summary>
    ''' Outgoing links, whose ToNode values make up Destinations.
    ''' </summary>
    Private myDestinationLinks As GoLayoutTreeNetwork.LinkArrayList
    ''' <summary>
    ''' Enumerates the outgoing list itself rather than a list built for this read, unlike
    ''' Destinations and Links.
    ''' </summary>
    Public ReadOnly Property DestinationLinks() As GoLayoutTreeNetwork.LinkEnumerator
        Get
            Return Me.GetLinkEnumerator(Me.myDestinationLinks)
        End Get
    End Property 'DestinationLinks


    Public ReadOnly Property DestinationLinksCount() As Integer
        Get
            Return Me.myDestinationLinks.Count
        End Get
    End Property 'DestinationLinksCount

    ''' <summary>
    ''' Friend access to the live outgoing list, so other layout classes in the assembly can change
    ''' it directly, without the duplicate guard in AddDestinationLink.
    ''' </summary>
    Friend ReadOnly Property DestinationLinksList() As GoLayoutTreeNetwork.LinkArrayList
        Get
            Return Me.myDestinationLinks
        End Get
    End Property 'DestinationLinksList

    Public ReadOnly Property Destinations() As GoLayoutTreeNetwork.NodeEnumerator
        Get
            ' Builds a new list on each read, skipping links whose ToNode is Nothing and listing
            ' each node once. Two parallel links to the same child therefore yield one entry.
            Dim nodes As New GoLayoutTreeNetwork.NodeArrayList
            Dim node As GoLayoutTreeNode

            For Each link As GoLayoutTreeLink In Me.myDestinationLinks
                node = link.ToNode

                If node IsNot Nothing AndAlso Not nodes.Contains(node) Then
                    nodes.Add(node)
                End If
            Next

            Return GetNodeEnumerator(nodes)
        End Get
    End Property 'Destinations

    Public Property Focus() As SizeF
        Get
            Return Me.myFocus
        End Get
        Set(ByVal value As SizeF)
            Me.myFocus = value
        End Set
    End Property 'Focus

    Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject, IGoNode.GoObject, IGoPort.GoObject
        Get
            Return Me.myGoObject
        End Get
        Set(ByVal value As GoObject)
            ' Assigning Nothing clears the reference but keeps the last bounds and focus.
            Me.myGoObject = value

            ' The object's current bounds become the node's bounds, and Focus is measured from
            ' their top-left corner to the centre of the selection object, or to the object's own
            ' centre if there is none. Example: bounds (10, 20, 80, 40) with a selection centre of
            ' (50, 30) give Focus (40, 10), so Center then equals that selection centre.
            If Me.myGoObject IsNot Nothing Then
                Dim focusPos As PointF

                If Me.myGoObject.SelectionObject IsNot Nothing Then
                    focusPos = Me.myGoObject.SelectionObject.Center
                Else
                    focusPos = Me.myGoObject.Center
                End If
                Me.myBounds = Me.myGoObject.Bounds
                Me.myFocus = New SizeF(focusPos.X - Me.myBounds.X, focusPos.Y - Me.myBounds.Y)
            End If

        End Set
    End Property 'GoObject


    Private myGoObject As GoObject
    Public ReadOnly Property Height() As Single
        Get
            Return Me.Bounds.Height
        End Get
    End Property 'Height

    Public Property Initialized() As Boolean
        Get
            ' CBool turns any nonzero result of the mask into True. The setter changes only this
            ' bit with Or and And Not, leaving every other flag in InternalFlags intact.
            Return CBool(myInternalFlags And myInitializedFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myInternalFlags = myInternalFlags Or myInitializedFlag
            Else
                myInternalFlags = myInternalFlags And Not myInitializedFlag
            End If
        End Set
    End Property 'Initialized

    ''' <summary>
    ''' Raw access to the packed bits behind Initialized, SetsPortSpot, SetsChildPortSpot and the
    ''' routing flags. Assigning it overwrites all of them together.
    ''' </summary>
    Public Property InternalFlags() As Integer
        Get
            Return Me.myInternalFlags
        End Get
        Set(ByVal value As Integer)
            Me.myInternalFlags = value
        End Set
    End Property 'InternalFlags

    ' Network
    Public Property LayerSpacing() As Single
        Get
            Return Me.myLayerSpacing
        End Get
        Set(ByVal value As Single)
            Me.myLayerSpacing = value
        End Set
    End Property 'LayerSpacing


    ' TreeNetwork
    Public Property Level() As Integer
        Get
            Return Me.myLevel
        End Get
        Set(ByVal value As Integer)
            Me.myLevel = value
        End Set
    End Property 'Level

    ''' <summary>
    ''' Starts from every incoming link, then appends outgoing links that are not already present. A
    ''' link held in both lists is therefore listed once here, whereas LinksCount counts it twice.
    ''' </summary>
    Public ReadOnly Property Links() As GoLayoutTreeNetwork.LinkEnumerator
        Get
            Dim linkList As New GoLayoutTreeNetwork.LinkArrayList

            For Each link As GoLayoutTreeLink In Me.mySourceLinks
                linkList.Add(link)
            Next

            For Each link As GoLayoutTreeLink In Me.myDestinationLinks

                If Not linkList.Contains(link) Then
                    linkList.Add(link)
                End If
            Next

            Return Me.GetLinkEnumerator(linkList)
        End Get
    End Property 'Links

    Public ReadOnly Property LinksCount() As Integer
        Get
            ' Plain sum of both list lengths with no de-duplication, matching the size that
            ' CopyLinksArray allocates.
            Return Me.myDestinationLinks.Count + Me.mySourceLinks.Count
        End Get
    End Property 'LinksCount

    ' TreeNetwork
    Public Property MaxChildrenCount() As Integer
        Get
            Return Me.myMaxChildrenCount
        End Get
        Set(ByVal value As Integer)
            Me.myMaxChildrenCount = value
        End Set
    End Property 'MaxChildrenCount

    Public Property MaxGenerationCount() As Integer
        Get
            Return Me.myMaxGenerationCount
        End Get
        Set(ByVal value As Integer)
            Me.myMaxGenerationCount = value
        End Set
    End Property 'MaxGenerationCount

    Private myMaxGenerationCount As Integer
    ' Container
    Public Property Network() As GoLayoutTreeNetwork
        Get
            Return Me.myNetwork
        End Get
        Set(ByVal value As GoLayoutTreeNetwork)
            Me.myNetwork = value
        End Set
    End Property 'Network

    Public Property NodeIndent() As Single
        Get
            Return Me.myNodeIndent
        End Get
        Set(ByVal value As Single)
            Me.myNodeIndent = value
        End Set
    End Property 'NodeIndent

    Public ReadOnly Property Nodes() As GoLayoutTreeNetwork.NodeEnumerator
        Get
            ' Collects the far ends of incoming links first, then those of outgoing links,
            ' skipping Nothing and repeats. A node linked both ways, or this node itself through a
            ' self-link, appears once.
            Dim nodeList As New GoLayoutTreeNetwork.NodeArrayList
            Dim node As GoLayoutTreeNode

            For Each link As GoLayoutTreeLink In Me.mySourceLinks
                node = link.FromNode

                If (node IsNot Nothing) AndAlso Not nodeList.Contains(node) Then
                    nodeList.Add(node)
                End If
            Next

            For Each link As GoLayoutTreeLink In Me.myDestinationLinks
                node = link.ToNode

                If (node IsNot Nothing) AndAlso Not nodeList.Contains(node) Then
                    nodeList.Add(node)
                End If
            Next

            Return Me.GetNodeEnumerator(nodeList)
        End Get
    End Property 'Nodes

    Public Property NodeSpacing() As Single
        Get
            Return Me.myNodeSpacing
        End Get
        Set(ByVal value As Single)
            Me.myNodeSpacing = value
        End Set
    End Property 'NodeSpacing

    Private ReadOnly Property IGoNode_DestinationLinks() As IEnumerable Implements IGoNode.DestinationLinks
        Get
            Return Me.GetLinkEnumerator(Me.myDestinationLinks)
        End Get
    End Property 'IGoNode.DestinationLinks


    Private ReadOnly Property IGoNode_Destinations() As IEnumerable Implements IGoNode.Destinations
        Get
            Return Me.Destinations
        End Get
    End Property 'IGoNode.Destinations

    Private ReadOnly Property IGoNode_Links() As IEnumerable Implements IGoNode.Links
        Get
            Return Me.Links
        End Get
    End Property 'IGoNode.Links


    Private ReadOnly Property IGoNode_Nodes() As IEnumerable Implements IGoNode.Nodes
        Get
            Return Me.Nodes
        End Get
    End Property 'IGoNode.Nodes


    ' Port
    Private ReadOnly Property IGoNode_Ports() As IEnumerable Implements IGoNode.Ports
        Get
            ' The node has no separate ports, so this returns Nothing and callers of IGoNode.Ports
            ' must check for it. IGoPort.Node returns the node itself instead.
            Return Nothing
        End Get
    End Property 'IGoNode.Ports

    Private ReadOnly Property IGoNode_SourceLinks() As IEnumerable Implements IGoNode.SourceLinks
        Get
            Return Me.GetLinkEnumerator(Me.mySourceLinks)
        End Get
    End Property 'IGoNode.SourceLinks

    Private ReadOnly Property IGoNode_Sources() As IEnumerable Implements IGoNode.Sources
        Get
            Return Me.Sources
        End Get
    End Property 'IGoNode.Sources


    Private ReadOnly Property IGoPort_DestinationLinks() As IEnumerable Implements IGoPort.DestinationLinks
        Get
            Return Me.GetLinkEnumerator(Me.myDestinationLinks)
        End Get
    End Property 'IGoPort.DestinationLinks


    Private ReadOnly Property IGoPort_DestinationLinksCount() As Integer Implements IGoPort.DestinationLinksCount
        Get
            Return Me.myDestinationLinks.Count
        End Get
    End Property 'IGoPort.DestinationLinksCount

    Private ReadOnly Property IGoPort_Links() As IEnumerable Implements IGoPort.Links
        Get
            ' Same result as the public Links property, built with indexed loops: incoming links
            ' first, then outgoing ones not already added.
            Dim links As New GoLayoutTreeNetwork.LinkArrayList
            Dim i As Integer = 0

            While i < Me.mySourceLinks.Count
                links.Add(mySourceLinks(i))
                i += 1
            End While
            i = 0

            While i < Me.myDestinationLinks.Count

                If Not links.Contains(myDestinationLinks(i)) Then
                    links.Add(myDestinationLinks(i))
                End If
                i += 1
            End While

            Return New GoLayoutTreeNetwork.LinkEnumerator(links)
        End Get
    End Property 'IGoPort.Links


    ''' <summary>
    ''' Counts a link held in both lists twice, unlike the de-duplicated Links enumeration.
    ''' </summary>
    Private ReadOnly Property IGoPort_LinksCount() As Integer Implements IGoPort.LinksCount
        Get
            Return Me.myDestinationLinks.Count + Me.mySourceLinks.Count
        End Get
    End Property 'IGoPort.LinksCount

    Private ReadOnly Property IGoPort_Node() As IGoNode Implements IGoPort.Node
        Get
            ' The node serves as its own port, so the IGoPort view leads straight back to this
            ' same object.
            Return Me
        End Get
    End Property 'IGoPort.Node


    Private ReadOnly Property IGoPort_SourceLinks() As IEnumerable Implements IGoPort.SourceLinks
        Get
            Return Me.GetLinkEnumerator(Me.mySourceLinks)
        End Get
    End Property 'IGoPort.SourceLinks

    Private ReadOnly Property IGoPort_SourceLinksCount() As Integer Implements IGoPort.SourceLinksCount
        Get
            Return Me.mySourceLinks.Count
        End Get
    End Property 'IGoPort.SourceLinksCount
    ' Parent
    Public Property Parent() As GoLayoutTreeNode
        Get
            Return Me.myParent
        End Get
        Set(ByVal value As GoLayoutTreeNode)
            Me.myParent = value
        End Set
    End Property 'Parent


    Public Property PortSpot() As Integer
        Get
            Return Me.myPortSpot
        End Get
        Set(ByVal value As Integer)
            Me.myPortSpot = value
        End Set
    End Property 'PortSpot

    ''' <summary>
    ''' Position is the top-left corner of Bounds, whereas Center adds the Focus offset. Setting
    ''' Position moves the box without resizing it, and Center shifts by the same amount.
    ''' </summary>
    Public Property Position() As PointF
        Get
            Dim rect As RectangleF = Me.Bounds

            Return New PointF(rect.X, Me.Bounds.Y)
        End Get
        Set(ByVal value As PointF)
            Me.myBounds.X = value.X
            Me.myBounds.Y = value.Y
        End Set
    End Property 'Position

    Public Property RelativePosition() As PointF
        Get
            Return Me.myRelativePosition
        End Get
        Set(ByVal value As PointF)
            Me.myRelativePosition = value
        End Set
    End Property 'RelativePosition

    ''' <summary>
    ''' The Friend routing flags use the low bits 1, 2 and 4 of InternalFlags, apart from the public
    ''' option bits. They are set and cleared in place with the same Or and And Not pattern as
    ''' Initialized.
    ''' </summary>
    Friend Property RouteAroundCentered() As Boolean
        Get
            Return CBool(myInternalFlags And myRouteAroundCenteredFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myInternalFlags = myInternalFlags Or myRouteAroundCenteredFlag
            Else
                myInternalFlags = myInternalFlags And Not myRouteAroundCenteredFlag
            End If
        End Set
    End Property 'RouteAroundCentered


    Friend Property RouteAroundLastParent() As Boolean
        Get
            Return CBool(myInternalFlags And myRouteAroundLastParentFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myInternalFlags = myInternalFlags Or myRouteAroundLastParentFlag
            Else
                myInternalFlags = myInternalFlags And Not myRouteAroundLastParentFlag
            End If
        End Set
    End Property 'RouteAroundLastParent


    Friend Property RouteFirstRow() As Boolean
        Get
            Return CBool(myInternalFlags And myRouteFirstRowFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myInternalFlags = myInternalFlags Or myRouteFirstRowFlag
            Else
                myInternalFlags = myInternalFlags And Not myRouteFirstRowFlag
            End If
        End Set
    End Property 'RouteFirstRow

    Public Property RowIndent() As Single
        Get
            Return Me.myRowIndent
        End Get
        Set(ByVal value As Single)
            Me.myRowIndent = value
        End Set
    End Property 'RowIndent

    Public Property RowSpacing() As Single
        Get
            Return Me.myRowSpacing
        End Get
        Set(ByVal value As Single)
            Me.myRowSpacing = value
        End Set
    End Property 'RowSpacing

    Public Property SetsChildPortSpot() As Boolean
        Get
            ' Stored inverted: the bit means the opposite option, so a cleared bit reads True. A
            ' new node, whose InternalFlags start at 0, therefore reports True.
            Return CBool(Not (Me.myInternalFlags And myNoSetsChildPortSpotFlag) = myNoSetsChildPortSpotFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' True clears the inverted bit and False sets it, the reverse of the Initialized
                ' setter.
                myInternalFlags = myInternalFlags And Not myNoSetsChildPortSpotFlag
            Else
                myInternalFlags = myInternalFlags Or myNoSetsChildPortSpotFlag
            End If
        End Set
    End Property 'SetsChildPortSpot

    Public Property SetsPortSpot() As Boolean
        Get
            ' Same inverted encoding as SetsChildPortSpot, using its own bit.
            Return CBool(Not (Me.myInternalFlags And myNoSetsPortSpotFlag) = myNoSetsPortSpotFlag)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myInternalFlags = myInternalFlags And Not myNoSetsPortSpotFlag
            Else
                myInternalFlags = myInternalFlags Or myNoSetsPortSpotFlag
            End If
        End Set
    End Property 'SetsPortSpot

    Public ReadOnly Property Size() As SizeF Implements IGoLayoutNetworkNode.Size
        Get
            ' Derived from the current bounds on each read, so it changes whenever Bounds or
            ' GoObject is assigned; there is no separate size field.
            Return New SizeF(Me.myBounds.Width, Me.myBounds.Height)
        End Get
    End Property 'Size

    Public Property Sorting() As GoLayoutTreeSorting
        Get
            Return Me.mySorting
        End Get
        Set(ByVal value As GoLayoutTreeSorting)
            Me.mySorting = value
        End Set
    End Property 'Sorting

    Public ReadOnly Property SourceLinks() As GoLayoutTreeNetwork.LinkEnumerator
        Get
            ' Enumerates the incoming list itself rather than a list built for this read.
            Return Me.GetLinkEnumerator(Me.mySourceLinks)
        End Get
    End Property 'SourceLinks


    Public ReadOnly Property SourceLinksCount() As Integer
        Get
            Return Me.mySourceLinks.Count
        End Get
    End Property 'SourceLinksCount

    ''' <summary>
    ''' Friend access to the live incoming list, bypassing the duplicate guard in AddSourceLink.
    ''' </summary>
    Friend ReadOnly Property SourceLinksList() As GoLayoutTreeNetwork.LinkArrayList
        Get
            Return Me.mySourceLinks
        End Get
    End Property 'SourceLinksList

    Public ReadOnly Property Sources() As GoLayoutTreeNetwork.NodeEnumerator
        Get
            ' Built fresh on each read from the FromNode of every incoming link, skipping Nothing
            ' and repeated nodes.
            Dim nodes As New GoLayoutTreeNetwork.NodeArrayList
            Dim node As GoLayoutTreeNode

            For Each link As GoLayoutTreeLink In Me.mySourceLinks
                node = link.FromNode

                If node IsNot Nothing AndAlso Not nodes.Contains(node) Then
                    nodes.Add(node)
                End If
            Next

            Return GetNodeEnumerator(nodes)
        End Get
    End Property 'Sources

    Public Property SubtreeOffset() As SizeF
        Get
            Return Me.mySubtreeOffset
        End Get
        Set(ByVal value As SizeF)
            Me.mySubtreeOffset = value
        End Set
    End Property 'SubtreeOffset

    Public Property SubtreeSize() As SizeF
        Get
            Return Me.mySubtreeSize
        End Get
        Set(ByVal value As SizeF)
            Me.mySubtreeSize = value
        End Set
    End Property 'SubtreeSize

    ''' <summary>
    ''' Kept apart from InternalFlags, so neither the flag properties nor
    ''' CopyInheritedPropertiesFrom read or change it.
    ''' </summary>
    Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
        Get
            Return Me.myFlags
        End Get
        Set(ByVal value As Integer)
            Me.myFlags = value
        End Set
    End Property 'UserFlags

    Public Property UserObject() As Object Implements IGoGraphPart.UserObject
        Get
            Return Me.myNodeUserData
        End Get
        Set(ByVal value As Object)
            Me.myNodeUserData = value
        End Set
    End Property 'UserObject

    Public ReadOnly Property Width() As Single
        Get
            Return Me.Bounds.Width
        End Get
    End Property 'Width
#End Region ' Properties

#Region "Member Variables / Fields"

#Region "Constant Fields" ' myInitializedFlag myNoSetsChildPortSpotFlag myNoSetsPortSpotFlag myRouteAroundCenteredFlag myRouteAroundLastParentFlag myRouteFirstRowFlag

    ''' <summary>
    ''' Single-bit masks within InternalFlags. The three public option bits lie well above the three
    ''' low routing bits, so each property reads and changes only its own bit.
    ''' </summary>
    Friend Const myInitializedFlag As Integer = 65536
    Friend Const myNoSetsChildPortSpotFlag As Integer = 262144
    Friend Const myNoSetsPortSpotFlag As Integer = 131072

    Friend Const myRouteAroundCenteredFlag As Integer = 2
    Friend Const myRouteAroundLastParentFlag As Integer = 4
    Friend Const myRouteFirstRowFlag As Integer = 1
    ''' <summary>
    ''' Zero-length array shared by every node as the default Children value.
    ''' </summary>
    Friend Shared ReadOnly NoChildren As GoLayoutTreeNode() = New GoLayoutTreeNode(-1) {}
    Friend LeftFringe As PointF()
#End Region ' Constant Fields:  myInitializedFlag myNoSetsChildPortSpotFlag myNoSetsPortSpotFlag myRouteAroundCenteredFlag myRouteAroundLastParentFlag myRouteFirstRowFlag

    Private myBreadthLimit As Single
    Private myChildPortSpot As Integer
    Private myChildren As GoLayoutTreeNode()
    Private myCommentMargin As Single
    Private myComments As IGoCollection
    Private myCommentSpacing As Single
    Private myCompaction As GoLayoutTreeCompaction
    Private myComparer As IComparer

    Private myFlags As Integer
    ''' <summary>
    ''' Offset from the top-left of Bounds to the node's Center. It is kept separate from Bounds so
    ''' that Center keeps its offset when the box is moved or replaced.
    ''' </summary>
    Private myFocus As SizeF
    ''' <summary>
    ''' Starts at 0, so Initialized and the routing flags begin False and the two inverted port-spot
    ''' options begin True.
    ''' </summary>
    Private myInternalFlags As Integer
    Private myLayerSpacing As Single
    Private myLevel As Integer

    Private myMaxChildrenCount As Integer
    ''' <summary>
    ''' ClearLinks deletes links through this reference, so it must be set before that call on a
    ''' node that has links.
    ''' </summary>
    Private myNetwork As GoLayoutTreeNetwork
    Private myNodeIndent As Single
    Private myNodeSpacing As Single
    Private myNodeUserData As Object
    Private myParent As GoLayoutTreeNode
    Private myPortSpot As Integer
    Private myRelativePosition As PointF
    Private myRowIndent As Single
    Private myRowSpacing As Single

    Private mySorting As GoLayoutTreeSorting
    ''' <summary>
    ''' Incoming links, whose FromNode values make up Sources.
    ''' </summary>
    Private mySourceLinks As GoLayoutTreeNetwork.LinkArrayList

    Private mySubtreeOffset As SizeF
    Private mySubtreeSize As SizeF

    Friend RightFringe As PointF()

#End Region ' Member Variables / Fields

End Class 'GoLayoutTreeNode

End Namespace
