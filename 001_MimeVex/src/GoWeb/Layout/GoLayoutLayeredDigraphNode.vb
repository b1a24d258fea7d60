' Represents one vertex of a layered-digraph layout network. It holds the vertex's geometry, the
' links that enter and leave it, and integer slots (layer, column, index, component, discover,
' finish) that layout code outside this class fills in. Links are kept in two lists: source links
' arrive at the node and destination links leave it. The public Add methods skip duplicates while
' the IGoPort entry points add without checking, and neighbour enumerations are built fresh on
' each call with repeats and missing ends removed. Assigning GoObject copies the diagram object's
' bounds and records where its focus point lies inside them; layout code then moves the node
' through Center or Position, and CommitPosition writes the result back so the object's focus
' point lands on the node's Center. The node serves as its own port, so the IGoNode and IGoPort
' members read the same two lists.
Imports MimeVex.GoWeb
Namespace GoWeb.Layout
    <Serializable()> _
    Public Class GoLayoutLayeredDigraphNode
        Implements IGoLayoutNetworkNode, IGoNode, IGoPort, IGoGraphPart

        ''' <summary>
        ''' Default 10 by 10 box at the origin, so with the default Focus of (5,5) a node with no
        ''' GoObject has its Center at (5,5).
        ''' </summary>
        Private myBounds As System.Drawing.RectangleF = New System.Drawing.RectangleF(0, 0, 10, 10)
        ''' <summary>
        ''' Column, component, discover, finish, index and layer are plain integer slots with no
        ''' range checks; nothing in this class reads them, so their meaning comes from the layout
        ''' code that sets them.
        ''' </summary>
        Private myColumn As Integer
        Private myComponent As Integer
        ''' <summary>
        ''' Links leaving this node; Destinations reads the ToNode of each one.
        ''' </summary>
        Private myDestinationLinks As GoLayoutLayeredDigraphNetwork.LinkArrayList = New GoLayoutLayeredDigraphNetwork.LinkArrayList
        Private myDiscover As Integer
        Private myFinish As Integer
        Private myFlags As Integer
        ''' <summary>
        ''' Offset from the top-left of myBounds to the point treated as the node's Center; set by
        ''' the GoObject setter and used by Center and CommitPosition.
        ''' </summary>
        Private myFocus As System.Drawing.SizeF = New System.Drawing.SizeF(5, 5)
        Private myGoObject As GoObject
        Private myIndex As Integer
        Private myLayer As Integer
        Private myNetwork As GoLayoutLayeredDigraphNetwork
        Private myNodeUserData As Object
        ''' <summary>
        ''' Links arriving at this node; Sources reads the FromNode of each one.
        ''' </summary>
        Private mySourceLinks As GoLayoutLayeredDigraphNetwork.LinkArrayList = New GoLayoutLayeredDigraphNetwork.LinkArrayList
        ''' <summary>
        ''' Stored flag with no effect inside this class.
        ''' </summary>
        Private myValid As Boolean

        ''' <summary>
        ''' Adds the link only if it is not already listed, so repeated calls leave one entry; the
        ''' IGoPort version below makes no such check.
        ''' </summary>
        Public Sub AddDestinationLink(ByVal destinationLink As GoLayoutLayeredDigraphLink)
            If (Not Me.myDestinationLinks.Contains(destinationLink)) Then Me.myDestinationLinks.Add(destinationLink)
        End Sub

        Public Sub AddSourceLink(ByVal sourceLink As GoLayoutLayeredDigraphLink)
            If (Not Me.mySourceLinks.Contains(sourceLink)) Then Me.mySourceLinks.Add(sourceLink)
        End Sub

        ''' <summary>
        ''' Moves the attached GoObject to match the layout result, and does nothing when no
        ''' GoObject is attached.
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
            Dim obj As GoObject
            Dim objPosition As System.Drawing.PointF
            Dim sel As System.Drawing.PointF
            obj = Me.GoObject
            If (Not obj Is Nothing) Then
                ' When a distinct selection object exists, the whole object is shifted so the
                ' selection object's center lands on Center, keeping its offset inside the object.
                ' Example: Center (100,50), selection center (40,35) and object position (20,30)
                ' give an offset of (20,5) and a new position of (80,45).
                If Not obj.SelectionObject Is Nothing AndAlso Not obj.SelectionObject Is obj Then
                    sel = obj.SelectionObject.Center
                    objPosition = obj.Position
                    obj.Position = New System.Drawing.PointF((Me.Center.X - (sel.X - objPosition.X)), (Me.Center.Y - (sel.Y - objPosition.Y)))
                Else
                    ' With no distinct selection object, the object's own center is placed at
                    ' Center.
                    obj.Center = Me.Center
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes only the first occurrence; a link that is not in the list is ignored.
        ''' </summary>
        Public Sub DeleteDestinationLink(ByVal destinationLink As GoLayoutLayeredDigraphLink)
            Dim loc As Integer
            loc = Me.myDestinationLinks.IndexOf(destinationLink)
            If (loc <> -1) Then Me.myDestinationLinks.RemoveAt(loc)
        End Sub

        ''' <summary>
        ''' Same first-occurrence removal as DeleteDestinationLink, applied to the arriving links.
        ''' </summary>
        Public Sub DeleteSourceLink(ByVal sourceLink As GoLayoutLayeredDigraphLink)
            Dim loc As Integer
            loc = Me.mySourceLinks.IndexOf(sourceLink)
            If (loc <> -1) Then Me.mySourceLinks.RemoveAt(loc)
        End Sub

        ''' <summary>
        ''' Wraps the given list in a new enumerator on each call; every link-returning property
        ''' goes through this or builds its enumerator the same way.
        ''' </summary>
        Private Shared Function GetLinkEnumerator(ByVal list As GoLayoutLayeredDigraphNetwork.LinkArrayList) As GoLayoutLayeredDigraphNetwork.LinkEnumerator
            Return New GoLayoutLayeredDigraphNetwork.LinkEnumerator(list)
        End Function

        Private Shared Function GetNodeEnumerator(ByVal list As GoLayoutLayeredDigraphNetwork.NodeArrayList) As GoLayoutLayeredDigraphNetwork.NodeEnumerator
            Return New GoLayoutLayeredDigraphNetwork.NodeEnumerator(list)
        End Function

        ''' <summary>
        ''' Only GoLayoutLayeredDigraphLink instances are stored, and other link types are dropped
        ''' without notice; unlike AddDestinationLink, no duplicate check is made.
        ''' </summary>
        Private Sub IGoPort_AddDestinationLink(ByVal l As IGoLink) Implements IGoPort.AddDestinationLink

            Dim dlink As GoLayoutLayeredDigraphLink = TryCast(l, GoLayoutLayeredDigraphLink)
            If dlink IsNot Nothing Then
                Me.myDestinationLinks.Add(dlink)
            End If
        End Sub

        Private Sub IGoPort_AddSourceLink(ByVal l As IGoLink) Implements IGoPort.AddSourceLink

            Dim slink As GoLayoutLayeredDigraphLink = TryCast(l, GoLayoutLayeredDigraphLink)
            If slink IsNot Nothing Then
                Me.mySourceLinks.Add(slink)
            End If
        End Sub

        ''' <summary>
        ''' The node accepts links in both directions, and IsValidLink accepts any target port.
        ''' </summary>
        Private Function IGoPort_CanLinkFrom() As Boolean Implements IGoPort.CanLinkFrom
            Return True
        End Function

        Private Function IGoPort_CanLinkTo() As Boolean Implements IGoPort.CanLinkTo
            Return True
        End Function

        ''' <summary>
        ''' Asks the owning Network to delete each source link, then each destination link; Network
        ''' must be set whenever any link is present, or the call throws.
        ''' </summary>
        Private Sub IGoPort_ClearLinks() Implements IGoPort.ClearLinks
            For Each sl As GoLayoutLayeredDigraphLink In Me.SourceLinks
                Me.Network.DeleteLink(sl)
            Next sl
            For Each dl As GoLayoutLayeredDigraphLink In Me.DestinationLinks
                Me.Network.DeleteLink(dl)
            Next dl
        End Sub

        ''' <summary>
        ''' Checks both directions, so a hit in either list counts.
        ''' </summary>
        Private Function IGoPort_ContainsLink(ByVal l As IGoLink) As Boolean Implements IGoPort.ContainsLink

            Dim link As GoLayoutLayeredDigraphLink = TryCast(l, GoLayoutLayeredDigraphLink)
            Return Me.mySourceLinks.Contains(link) OrElse Me.myDestinationLinks.Contains(link)
        End Function

        ''' <summary>
        ''' Source links come first, followed by destination links, with no de-duplication, so a
        ''' link held in both lists appears twice. With no links the upper bound is -1, which yields
        ''' an empty array.
        ''' </summary>
        Private Function IGoPort_CopyLinksArray() As IGoLink() Implements IGoPort.CopyLinksArray

            Dim result As IGoLink() = New IGoLink(Me.myDestinationLinks.Count + Me.mySourceLinks.Count - 1) {}
            Dim slCount As Integer = Me.mySourceLinks.Count
            For i As Integer = 0 To slCount - 1
                result(i) = Me.mySourceLinks(i)
            Next i
            For i As Integer = 0 To Me.myDestinationLinks.Count - 1
                result(i + slCount) = Me.myDestinationLinks(i)
            Next i
            Return result
        End Function

        Private Function IGoPort_IsValidLink(ByVal [to] As IGoPort) As Boolean Implements IGoPort.IsValidLink
            Return True
        End Function

        ''' <summary>
        ''' Link change notifications are ignored.
        ''' </summary>
        Private Sub IGoPort_OnLinkChanged(ByVal link As IGoLink, ByVal subhint As Integer, ByVal oldInt As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newInt As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF) Implements IGoPort.OnLinkChanged

        End Sub

        ''' <summary>
        ''' Removes the link from both lists, since the caller does not say which end this node is;
        ''' each list loses at most its first occurrence.
        ''' </summary>
        Private Sub IGoPort_RemoveLink(ByVal l As IGoLink) Implements IGoPort.RemoveLink

            Dim link As GoLayoutLayeredDigraphLink = TryCast(l, GoLayoutLayeredDigraphLink)
            If link IsNot Nothing Then
                Me.DeleteDestinationLink(link)
                Me.DeleteSourceLink(link)
            End If
        End Sub

        Public Property Bounds() As System.Drawing.RectangleF Implements IGoLayoutNetworkNode.Bounds
            Get
                Return (myBounds)
            End Get
            Set(ByVal value As System.Drawing.RectangleF)
                myBounds = value
            End Set
        End Property

        ''' <summary>
        ''' The node's focus point in layout coordinates: the top-left of Bounds plus Focus. Setting
        ''' it moves Bounds without resizing; for example, with Focus (20,5), setting Center to
        ''' (100,50) puts Bounds at (80,45).
        ''' </summary>
        Public Property Center() As System.Drawing.PointF Implements IGoLayoutNetworkNode.Center
            Get
                Dim p As System.Drawing.RectangleF
                p = Me.Bounds
                Return New System.Drawing.PointF(p.X + Focus.Width, Me.Bounds.Y + Focus.Height)
            End Get
            Set(ByVal value As System.Drawing.PointF)
                myBounds.X = value.X - Focus.Width
                myBounds.Y = value.Y - Focus.Height
            End Set
        End Property

        Public Property Column() As Integer
            Get
                Return (myColumn)
            End Get
            Set(ByVal value As Integer)
                myColumn = value
            End Set
        End Property

        Public Property Component() As Integer
            Get
                Return (myComponent)
            End Get
            Set(ByVal value As Integer)
                myComponent = value
            End Set
        End Property

        Public ReadOnly Property DestinationLinks() As GoLayoutLayeredDigraphNetwork.LinkEnumerator
            Get
                Return GetLinkEnumerator(Me.myDestinationLinks)
            End Get
        End Property

        Public ReadOnly Property DestinationLinksCount() As Integer
            Get
                Return (Me.myDestinationLinks.Count)
            End Get
        End Property

        ''' <summary>
        ''' Gives Friend code the list field itself rather than an enumerator, for code that needs
        ''' to index or change it directly.
        ''' </summary>
        Friend ReadOnly Property DestinationLinksList() As GoLayoutLayeredDigraphNetwork.LinkArrayList
            Get
                Return (myDestinationLinks)
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list of the distinct ToNode ends of the destination links, skipping links
        ''' with no ToNode, in order of first appearance.
        ''' </summary>
        Public ReadOnly Property Destinations() As GoLayoutLayeredDigraphNetwork.NodeEnumerator
            Get
                Dim toNodes As GoLayoutLayeredDigraphNetwork.NodeArrayList
                toNodes = New GoLayoutLayeredDigraphNetwork.NodeArrayList
                Dim toNode As GoLayoutLayeredDigraphNode

                For Each link As GoLayoutLayeredDigraphLink In Me.myDestinationLinks
                    toNode = link.ToNode
                    If (toNode IsNot Nothing AndAlso Not toNodes.Contains(toNode)) Then
                        toNodes.Add(toNode)
                    End If
                Next link

                Return GetNodeEnumerator(toNodes)
            End Get
        End Property

        Public Property Discover() As Integer
            Get
                Return (myDiscover)
            End Get
            Set(ByVal value As Integer)
                myDiscover = value
            End Set
        End Property

        Public Property Finish() As Integer
            Get
                Return (myFinish)
            End Get
            Set(ByVal value As Integer)
                myFinish = value
            End Set
        End Property

        Public Property Focus() As System.Drawing.SizeF
            Get
                Return (myFocus)
            End Get
            Set(ByVal value As System.Drawing.SizeF)
                myFocus = value
            End Set
        End Property

        ''' <summary>
        ''' One property serves IGoGraphPart, IGoNode and IGoPort, so all three see the same object.
        ''' </summary>
        Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject, IGoNode.GoObject, IGoPort.GoObject
            Get
                Return (myGoObject)
            End Get
            Set(ByVal value As GoObject)
                Dim focusPoint As System.Drawing.PointF
                myGoObject = value
                ' A non-null object's Bounds are copied, and Focus becomes the offset from their
                ' top-left to the selection object's center, or to the object's own center.
                ' Example: bounds at (20,30) sized 40x20 with a selection center of (40,35) give
                ' Focus (20,5). Assigning Nothing keeps the previous Bounds and Focus.
                If (myGoObject IsNot Nothing) Then
                    If (myGoObject.SelectionObject IsNot Nothing) Then
                        focusPoint = myGoObject.SelectionObject.Center
                    Else
                        focusPoint = myGoObject.Center
                    End If
                    myBounds = myGoObject.Bounds
                    myFocus = New System.Drawing.SizeF(focusPoint.X - myBounds.X, focusPoint.Y - myBounds.Y)
                End If
            End Set
        End Property

        Public ReadOnly Property Height() As Single
            Get
                Return (Me.Bounds.Height)
            End Get
        End Property

        Public Property Index() As Integer
            Get
                Return (myIndex)
            End Get
            Set(ByVal value As Integer)
                myIndex = value
            End Set
        End Property

        Public Property Layer() As Integer
            Get
                Return (myLayer)
            End Get
            Set(ByVal value As Integer)
                myLayer = value
            End Set
        End Property

        ''' <summary>
        ''' Union of source links and then destination links, each listed once, so a link in both
        ''' lists counts once here but twice in LinksCount.
        ''' </summary>
        Public ReadOnly Property Links() As GoLayoutLayeredDigraphNetwork.LinkEnumerator
            Get
                Dim linkList As GoLayoutLayeredDigraphNetwork.LinkArrayList
                linkList = New GoLayoutLayeredDigraphNetwork.LinkArrayList
                For Each link As GoLayoutLayeredDigraphLink In Me.mySourceLinks
                    linkList.Add(link)
                Next link
                For Each link As GoLayoutLayeredDigraphLink In Me.myDestinationLinks
                    If (Not linkList.Contains(link)) Then
                        linkList.Add(link)
                    End If
                Next link

                Return GetLinkEnumerator(linkList)
            End Get
        End Property

        ''' <summary>
        ''' Plain sum of both list counts, without the de-duplication that Links applies.
        ''' </summary>
        Public ReadOnly Property LinksCount() As Integer
            Get
                Return (Me.myDestinationLinks.Count + Me.mySourceLinks.Count)
            End Get
        End Property

        Public Property Network() As GoLayoutLayeredDigraphNetwork
            Get
                Return (myNetwork)
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNetwork)
                myNetwork = value
            End Set
        End Property

        ''' <summary>
        ''' Distinct neighbour nodes: the FromNode ends of source links first, then the ToNode ends
        ''' of destination links, skipping Nothing and repeats. A self-loop makes the node its own
        ''' neighbour.
        ''' </summary>
        Public ReadOnly Property Nodes() As GoLayoutLayeredDigraphNetwork.NodeEnumerator
            Get
                Dim neighbors As GoLayoutLayeredDigraphNetwork.NodeArrayList
                neighbors = New GoLayoutLayeredDigraphNetwork.NodeArrayList
                Dim sourceNode As GoLayoutLayeredDigraphNode
                Dim destinationNode As GoLayoutLayeredDigraphNode
                For Each link As GoLayoutLayeredDigraphLink In Me.mySourceLinks
                    sourceNode = link.FromNode
                    If (sourceNode IsNot Nothing AndAlso Not neighbors.Contains(sourceNode)) Then
                        neighbors.Add(sourceNode)
                    End If
                Next link
                For Each link As GoLayoutLayeredDigraphLink In Me.myDestinationLinks
                    destinationNode = link.ToNode
                    If (destinationNode IsNot Nothing AndAlso Not neighbors.Contains(destinationNode)) Then
                        neighbors.Add(destinationNode)
                    End If
                Next link

                Return GetNodeEnumerator(neighbors)
            End Get
        End Property

        Private ReadOnly Property IGoNode_DestinationLinks() As System.Collections.IEnumerable Implements IGoNode.DestinationLinks
            Get
                Return GetLinkEnumerator(Me.myDestinationLinks)
            End Get
        End Property

        Private ReadOnly Property IGoNode_Destinations() As System.Collections.IEnumerable Implements IGoNode.Destinations
            Get
                Return Me.Destinations
            End Get
        End Property

        Private ReadOnly Property IGoNode_Links() As System.Collections.IEnumerable Implements IGoNode.Links
            Get
                Return Me.Links
            End Get
        End Property

        Private ReadOnly Property IGoNode_Nodes() As System.Collections.IEnumerable Implements IGoNode.Nodes
            Get
                Return Me.Nodes
            End Get
        End Property

        ''' <summary>
        ''' The node acts as its own port (IGoPort.Node returns Me), and this returns Nothing rather
        ''' than an empty sequence.
        ''' </summary>
        Private ReadOnly Property IGoNode_Ports() As System.Collections.IEnumerable Implements IGoNode.Ports
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IGoNode_SourceLinks() As System.Collections.IEnumerable Implements IGoNode.SourceLinks
            Get
                Return GetLinkEnumerator(Me.mySourceLinks)
            End Get
        End Property

        Private ReadOnly Property IGoNode_Sources() As System.Collections.IEnumerable Implements IGoNode.Sources
            Get
                Return Me.Sources
            End Get
        End Property

        Private ReadOnly Property IGoPort_DestinationLinks() As System.Collections.IEnumerable Implements IGoPort.DestinationLinks
            Get
                Return GetLinkEnumerator(Me.myDestinationLinks)
            End Get
        End Property

        Private ReadOnly Property IGoPort_DestinationLinksCount() As Integer Implements IGoPort.DestinationLinksCount
            Get
                Return Me.myDestinationLinks.Count
            End Get
        End Property

        ''' <summary>
        ''' Same de-duplicated union as Links, built with index loops.
        ''' </summary>
        Private ReadOnly Property IGoPort_Links() As System.Collections.IEnumerable Implements IGoPort.Links
            Get
                Dim links As GoLayoutLayeredDigraphNetwork.LinkArrayList
                links = New GoLayoutLayeredDigraphNetwork.LinkArrayList

                For i As Integer = 0 To Me.mySourceLinks.Count - 1
                    links.Add(Me.mySourceLinks(i))
                Next i
                For i As Integer = 0 To Me.myDestinationLinks.Count - 1
                    If Not links.Contains(Me.myDestinationLinks(i)) Then links.Add(Me.myDestinationLinks(i))
                Next i

                Return New GoLayoutLayeredDigraphNetwork.LinkEnumerator(links)
            End Get
        End Property

        Private ReadOnly Property IGoPort_LinksCount() As Integer Implements IGoPort.LinksCount
            Get
                Return Me.myDestinationLinks.Count + Me.mySourceLinks.Count
            End Get
        End Property

        Private ReadOnly Property IGoPort_Node() As IGoNode Implements IGoPort.Node
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property IGoPort_SourceLinks() As System.Collections.IEnumerable Implements IGoPort.SourceLinks
            Get
                Return GetLinkEnumerator(Me.mySourceLinks)
            End Get
        End Property

        Private ReadOnly Property IGoPort_SourceLinksCount() As Integer Implements IGoPort.SourceLinksCount
            Get
                Return Me.mySourceLinks.Count
            End Get
        End Property

        ''' <summary>
        ''' Top-left of Bounds, unlike Center, which adds Focus; setting it moves the box without
        ''' resizing it.
        ''' </summary>
        Public Property Position() As System.Drawing.PointF
            Get
                Dim p As System.Drawing.RectangleF
                p = Me.Bounds
                Return New System.Drawing.PointF(p.X, Me.Bounds.Y)
            End Get
            Set(ByVal value As System.Drawing.PointF)
                myBounds.X = value.X
                myBounds.Y = value.Y
            End Set
        End Property

        Public ReadOnly Property Size() As System.Drawing.SizeF Implements IGoLayoutNetworkNode.Size
            Get
                Return New System.Drawing.SizeF(myBounds.Width, myBounds.Height)
            End Get
        End Property

        Public ReadOnly Property SourceLinks() As GoLayoutLayeredDigraphNetwork.LinkEnumerator
            Get
                Return GetLinkEnumerator(Me.mySourceLinks)
            End Get
        End Property

        Public ReadOnly Property SourceLinksCount() As Integer
            Get
                Return (mySourceLinks.Count)
            End Get
        End Property

        Friend ReadOnly Property SourceLinksList() As GoLayoutLayeredDigraphNetwork.LinkArrayList
            Get
                Return (Me.mySourceLinks)
            End Get
        End Property

        ''' <summary>
        ''' Distinct FromNode ends of the source links, skipping Nothing, in order of first
        ''' appearance.
        ''' </summary>
        Public ReadOnly Property Sources() As GoLayoutLayeredDigraphNetwork.NodeEnumerator
            Get
                Dim fromNodes As GoLayoutLayeredDigraphNetwork.NodeArrayList
                fromNodes = New GoLayoutLayeredDigraphNetwork.NodeArrayList
                Dim fromNode As GoLayoutLayeredDigraphNode

                For Each link As GoLayoutLayeredDigraphLink In Me.mySourceLinks
                    fromNode = link.FromNode
                    If (fromNode IsNot Nothing AndAlso Not fromNodes.Contains(fromNode)) Then
                        fromNodes.Add(fromNode)
                    End If
                Next link

                Return GetNodeEnumerator(fromNodes)
            End Get
        End Property

        ''' <summary>
        ''' UserFlags and UserObject are free slots for callers; this class stores them without
        ''' reading them.
        ''' </summary>
        Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
            Get
                Return (myFlags)
            End Get
            Set(ByVal value As Integer)
                myFlags = value
            End Set
        End Property

        Public Property UserObject() As Object Implements IGoGraphPart.UserObject
            Get
                Return (myNodeUserData)
            End Get
            Set(ByVal value As Object)
                myNodeUserData = value
            End Set
        End Property

        Public Property Valid() As Boolean
            Get
                Return (myValid)
            End Get
            Set(ByVal value As Boolean)
                myValid = value
            End Set
        End Property

        Public ReadOnly Property Width() As Single
            Get
                Return (Me.Bounds.Width)
            End Get
        End Property
    End Class
End Namespace
