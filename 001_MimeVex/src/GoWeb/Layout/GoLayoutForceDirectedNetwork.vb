' GoLayoutForceDirectedNetwork: the network of GoLayoutNetwork.vb over the force-directed node
' and link classes, with the members GoLayoutForceDirected and those classes call.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Namespace GoWeb.Layout

    ''' <summary>
    ''' Keeps the layout graph twice: in insertion-ordered lists that the Nodes and Links
    ''' enumerators walk, and in hashtables keyed by GoObject that FindNode and FindLink use. Every
    ''' add and remove path updates both, and sets or clears the item's Network so LinkNodes can
    ''' tell which network owns a node.
    ''' </summary>
    <Serializable()> _
    Public Class GoLayoutForceDirectedNetwork
        Implements IGoLayoutNetwork

        Private myLayout As GoLayoutTree
        ''' <summary>
        ''' GoObject to link; only the first link added for a given GoObject is registered, and
        ''' RemoveLink drops the entry only if it still points at the link being removed.
        ''' </summary>
        Private myMapGoObjToLink As New Hashtable
        ''' <summary>
        ''' GoObject to node; unlike the link map, a later node for the same GoObject replaces the
        ''' earlier entry.
        ''' </summary>
        Private myMapGoObjToNode As New Hashtable
        Private myNetworkLinks As New LinkArrayList
        Private myNetworkNodes As New NodeArrayList

        Public Sub New()
        End Sub

        ''' <summary>
        ''' With onlytruenodes True, only objects that are IGoNode become nodes; other non-link
        ''' objects in the collection are ignored.
        ''' </summary>
        Public Sub New(ByVal collection As IGoCollection)
            AddNodesAndLinksFromCollection(collection, True)
        End Sub

        ''' <summary>
        ''' Reuses the network link already mapped to ilink.GoObject, so calling this twice for one
        ''' link updates its ends instead of adding a second entry to the links list.
        ''' </summary>
        Public Function AddLink(ByVal ilink As IGoLink) As GoLayoutForceDirectedLink
            If ilink Is Nothing Then Return Nothing
            ' if link already exists in this network, don't add it again
            Dim nllink As GoLayoutForceDirectedLink = FindLink(ilink.GoObject)
            If nllink Is Nothing Then
                ' A new network link gets its ends before AddLink(link) runs, because that
                ' overload registers the link with the FromNode and ToNode it finds at that
                ' moment.
                nllink = CreateNetworkLink()
                nllink.GoObject = ilink.GoObject
                ' An end is filled only when that node's GoObject is a GoGroup. For any other node
                ' the end stays Nothing.
                If ilink.FromNode IsNot Nothing Then
                    Dim g As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
                    If g IsNot Nothing Then
                        ' AddNode returns the existing node for g if there is one, so a group
                        ' shared by several links maps to a single network node.
                        Dim nnode As GoLayoutForceDirectedNode = AddNode(g)
                        nllink.FromNode = nnode
                    End If
                End If
                If ilink.ToNode IsNot Nothing Then
                    Dim g As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
                    If g IsNot Nothing Then
                        Dim nnode As GoLayoutForceDirectedNode = AddNode(g)
                        nllink.ToNode = nnode
                    End If
                End If
                AddLink(nllink)
                Return nllink
            Else
                ' For an existing link, a Nothing end on ilink clears that end; an end whose
                ' GoObject is not a GoGroup leaves the previous value in place.
                If ilink.FromNode IsNot Nothing Then
                    Dim g As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
                    If g IsNot Nothing Then
                        Dim nnode As GoLayoutForceDirectedNode = AddNode(g)
                        nllink.FromNode = nnode
                    End If
                Else
                    nllink.FromNode = Nothing
                End If
                If ilink.ToNode IsNot Nothing Then
                    Dim g As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
                    If g IsNot Nothing Then
                        Dim nnode As GoLayoutForceDirectedNode = AddNode(g)
                        nllink.ToNode = nnode
                    End If
                Else
                    nllink.ToNode = Nothing
                End If
                Return nllink
            End If
        End Function

        ''' <summary>
        ''' Adds without any duplicate check on the list, so the same link object added twice
        ''' appears twice in Links; the map keeps only the first link per GoObject.
        ''' </summary>
        Public Sub AddLink(ByVal link As GoLayoutForceDirectedLink)
            If link Is Nothing Then Return
            myNetworkLinks.Add(link)
            Dim gogobj As GoObject = link.GoObject
            If gogobj IsNot Nothing AndAlso FindLink(gogobj) Is Nothing Then
                myMapGoObjToLink(gogobj) = link
            End If
            Dim toNode As GoLayoutForceDirectedNode = link.ToNode
            If toNode IsNot Nothing Then
                ' The link is an incoming (source) link of its ToNode and an outgoing
                ' (destination) link of its FromNode; DeleteLink undoes exactly these two calls.
                toNode.AddSourceLink(link)
            End If
            Dim fromNode As GoLayoutForceDirectedNode = link.FromNode
            If fromNode IsNot Nothing Then
                fromNode.AddDestinationLink(link)
            End If
            link.Network = Me
        End Sub

        ''' <summary>
        ''' Looks up by GoObject first, so repeated calls with the same object return the same node
        ''' and the node list grows only once.
        ''' </summary>
        Public Function AddNode(ByVal node As GoObject) As GoLayoutForceDirectedNode
            If node Is Nothing Then Return Nothing
            ' if node already exists in this network, don't add it again
            Dim nlnode As GoLayoutForceDirectedNode = FindNode(node)
            If nlnode Is Nothing Then
                nlnode = CreateNetworkNode()
                nlnode.GoObject = node
                AddNode(nlnode)
            End If
            Return nlnode
        End Function

        Public Sub AddNode(ByVal node As GoLayoutForceDirectedNode)
            If node Is Nothing Then Return
            ' The node overload does not check FindNode, so adding a second node for an already
            ' mapped GoObject puts both in the list and points the map at the newer one.
            myNetworkNodes.Add(node)
            Dim gogobj As GoObject = node.GoObject
            If gogobj IsNot Nothing Then
                myMapGoObjToNode(gogobj) = node
            End If
            node.Network = Me
        End Sub

        ''' <summary>
        ''' Two passes over the collection: all nodes are created first, so the second pass can
        ''' resolve both ends of every link regardless of the order objects appear in.
        ''' </summary>
        Public Overridable Sub AddNodesAndLinksFromCollection(ByVal collection As IGoCollection, ByVal onlytruenodes As Boolean)
            If collection Is Nothing Then Return
            For Each obj As GoObject In collection
                ' Links are never made into nodes; when onlytruenodes is False every other object
                ' becomes a node, otherwise only IGoNode objects do.
                If Not TypeOf obj Is IGoLink Then
                    If Not onlytruenodes OrElse TypeOf obj Is IGoNode Then
                        If FindNode(obj) Is Nothing Then
                            Dim nlnode As GoLayoutForceDirectedNode = CreateNetworkNode()
                            nlnode.Network = Me
                            nlnode.GoObject = obj
                            AddNode(nlnode)
                        End If
                    End If
                End If
            Next
            For Each obj As GoObject In collection
                Dim ilink As IGoLink = TryCast(obj, IGoLink)
                If ilink IsNot Nothing Then
                    Dim fromPort As IGoPort = ilink.FromPort
                    Dim toPort As IGoPort = ilink.ToPort
                    ' A link is skipped when either port or port object is missing, or when a
                    ' network link for it already exists.
                    If fromPort IsNot Nothing AndAlso toPort IsNot Nothing AndAlso fromPort.GoObject IsNot Nothing AndAlso toPort.GoObject IsNot Nothing AndAlso FindLink(obj) Is Nothing Then
                        ' walk up to the closest object that is a node in this network
                        Dim fromObj As GoObject = fromPort.GoObject
                        ' Climbs from the port's object through its parents and stops at the first
                        ' object that is a node here, or at the topmost object; e.g. a port inside
                        ' a node inside a group stops at the node, not the group.
                        While fromObj.Parent IsNot Nothing
                            If FindNode(fromObj) IsNot Nothing Then
                                Exit While
                            End If
                            fromObj = fromObj.Parent
                        End While
                        Dim toObj As GoObject = toPort.GoObject
                        While toObj.Parent IsNot Nothing
                            If FindNode(toObj) IsNot Nothing Then
                                Exit While
                            End If
                            toObj = toObj.Parent
                        End While
                        ' Both ends resolving to the same node would make a self-link, so such
                        ' links are left out of the network.
                        If fromObj IsNot toObj Then
                            Dim fromNode As GoLayoutForceDirectedNode = FindNode(fromObj)
                            Dim toNode As GoLayoutForceDirectedNode = FindNode(toObj)
                            ' The topmost object reached by the climb may still not be a node (for
                            ' example when onlytruenodes filtered it out); the link is then
                            ' dropped.
                            If fromNode IsNot Nothing AndAlso toNode IsNot Nothing Then
                                LinkNodes(fromNode, toNode, obj)
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Overridable factory; AddLink(IGoLink), AddNodesAndLinksFromCollection and LinkNodes all
        ''' create links through it, so a subclass can supply its own link type.
        ''' </summary>
        Public Overridable Function CreateNetworkLink() As GoLayoutForceDirectedLink
            Return New GoLayoutForceDirectedLink()
        End Function

        ''' <summary>
        ''' Overridable factory used by both AddNode(GoObject) and AddNodesAndLinksFromCollection.
        ''' </summary>
        Public Overridable Function CreateNetworkNode() As GoLayoutForceDirectedNode
            Return New GoLayoutForceDirectedNode()
        End Function

        ''' <summary>
        ''' Detaches the link from both end nodes before RemoveLink takes it out of the list and map
        ''' and clears its Network.
        ''' </summary>
        Public Sub DeleteLink(ByVal link As GoLayoutForceDirectedLink)
            If link Is Nothing Then Return
            Dim toNode As GoLayoutForceDirectedNode = link.ToNode
            If toNode IsNot Nothing Then
                toNode.DeleteSourceLink(link)
            End If
            Dim fromNode As GoLayoutForceDirectedNode = link.FromNode
            If fromNode IsNot Nothing Then
                fromNode.DeleteDestinationLink(link)
            End If

            RemoveLink(link)
        End Sub

        ''' <summary>
        ''' Self-links are collected first and deleted afterwards because DeleteLink shifts the live
        ''' link list, which the Links enumerator reads directly; deleting while enumerating would
        ''' skip the link after each removed one.
        ''' </summary>
        Public Sub DeleteSelfLinks()
            Dim linkstobedeleted As New LinkArrayList
            For Each link As GoLayoutForceDirectedLink In Links
                If link.FromNode Is link.ToNode Then
                    linkstobedeleted.Add(link)
                End If
            Next
            For i As Integer = 0 To linkstobedeleted.Count - 1
                DeleteLink(linkstobedeleted(i))
            Next
        End Sub

        ''' <summary>
        ''' Nothing yields Nothing without touching the hashtable, whose indexer would throw on a
        ''' Nothing key.
        ''' </summary>
        Public Function FindLink(ByVal obj As GoObject) As GoLayoutForceDirectedLink
            If obj Is Nothing Then Return Nothing
            Return TryCast(myMapGoObjToLink(obj), GoLayoutForceDirectedLink)
        End Function

        Public Function FindNode(ByVal obj As GoObject) As GoLayoutForceDirectedNode
            If obj Is Nothing Then Return Nothing
            Return TryCast(myMapGoObjToNode(obj), GoLayoutForceDirectedNode)
        End Function

        ''' <summary>
        ''' With no collection given, a new GoSelection is created and returned; nodes' objects are
        ''' added before links' objects, and the Contains check keeps an object that is already
        ''' present from being added twice.
        ''' </summary>
        Public Function GetNodesAndLinks(ByVal coll As IGoCollection) As IGoCollection
            If coll Is Nothing Then coll = New GoSelection(Nothing)

            For Each node As GoLayoutForceDirectedNode In Nodes
                If node.GoObject IsNot Nothing AndAlso Not coll.Contains(node.GoObject) Then
                    coll.Add(node.GoObject)
                End If
            Next

            For Each link As GoLayoutForceDirectedLink In Links
                If link.GoObject IsNot Nothing AndAlso Not coll.Contains(link.GoObject) Then
                    coll.Add(link.GoObject)
                End If
            Next

            Return coll
        End Function

        ''' <summary>
        ''' Creates and registers a link between two nodes of this network, storing obj as its
        ''' GoObject; obj may be Nothing, in which case the link is listed but not mapped.
        ''' </summary>
        Public Function LinkNodes(ByVal fromNode As GoLayoutForceDirectedNode, ByVal toNode As GoLayoutForceDirectedNode, ByVal obj As GoObject) As GoLayoutForceDirectedLink
            ' Also returns Nothing when either node belongs to another network.
            If fromNode IsNot Nothing AndAlso toNode IsNot Nothing AndAlso fromNode.Network Is Me AndAlso toNode.Network Is Me Then
                Dim link As GoLayoutForceDirectedLink = CreateNetworkLink()
                link.GoObject = obj
                link.FromNode = fromNode
                link.ToNode = toNode
                AddLink(link)
                Return link
            Else
                Return Nothing
            End If
        End Function

        Private Function IGoLayoutNetwork_AddLink(ByVal link As IGoLink) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.AddLink
            Return AddLink(link)
        End Function

        Private Function IGoLayoutNetwork_AddNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.AddNode
            Return AddNode(node)
        End Function

        Private Function IGoLayoutNetwork_FindLink(ByVal obj As GoObject) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.FindLink
            Return FindLink(obj)
        End Function

        Private Function IGoLayoutNetwork_FindNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.FindNode
            Return FindNode(node)
        End Function

        ''' <summary>
        ''' Only the list and map are updated here; DeleteLink is the caller that also removes the
        ''' link from its nodes' link lists.
        ''' </summary>
        Friend Sub RemoveLink(ByVal link As GoLayoutForceDirectedLink)
            If link Is Nothing Then Return
            Dim i As Integer = myNetworkLinks.IndexOf(link)
            If i <> -1 Then
                myNetworkLinks.RemoveAt(i)
                Dim gogobj As GoObject = link.GoObject
                ' Another link with the same GoObject may own the map entry, so the entry is
                ' removed only when it belongs to this link.
                If gogobj IsNot Nothing AndAlso FindLink(gogobj) Is link Then
                    myMapGoObjToLink.Remove(gogobj)
                End If
                ' Network is cleared only when the link was found in this network's list.
                link.Network = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The layout this network belongs to, exposed through IGoLayoutNetwork as well.
        ''' </summary>
        Public Property Layout() As GoLayoutTree Implements IGoLayoutNetwork.Layout
            Get
                Return myLayout
            End Get
            Set(ByVal value As GoLayoutTree)
                myLayout = value
            End Set
        End Property

        ''' <summary>
        ''' Each call returns a fresh enumerator over the live list, so links added or removed later
        ''' are visible to an enumeration still in progress.
        ''' </summary>
        Public ReadOnly Property Links() As LinkEnumerator
            Get
                Return New LinkEnumerator(myNetworkLinks)
            End Get
        End Property

        Public ReadOnly Property Nodes() As NodeEnumerator
            Get
                Return New NodeEnumerator(myNetworkNodes)
            End Get
        End Property

        ''' <summary>
        ''' Hands out the backing list itself, not a copy, so callers see and can change the
        ''' network's nodes directly.
        ''' </summary>
        Friend ReadOnly Property NodesArray() As NodeArrayList
            Get
                Return myNetworkNodes
            End Get
        End Property

        Private ReadOnly Property IGoLayoutNetwork_Links() As IEnumerable Implements IGoLayoutNetwork.Links
            Get
                Return New LinkEnumerator(myNetworkLinks)
            End Get
        End Property

        Private ReadOnly Property IGoLayoutNetwork_Nodes() As IEnumerable Implements IGoLayoutNetwork.Nodes
            Get
                Return New NodeEnumerator(myNetworkNodes)
            End Get
        End Property

        ' This is just a simple ArrayList, but for some reason the .NET "ArrayList"
        ' can answer false if asked if it Contains an element that it actually does contain,
        ' if that element implements an explicit interface version of the Equals method.

        <Serializable()> _
        Friend Class LinkArrayList
            Implements IEnumerable

            Private myData As GoLayoutForceDirectedLink()
            Private myDataCount As Integer

            ''' <summary>
            ''' Capacity starts at 10 on first use and, when exceeded, grows to twice the new count:
            ''' adding the 11th item makes count 11, which exceeds 10, so the array becomes 22 long
            ''' and the old 10 items are copied across.
            ''' </summary>
            Public Function Add(ByVal x As GoLayoutForceDirectedLink) As Integer
                Dim i As Integer = myDataCount
                myDataCount += 1
                If myData Is Nothing Then myData = New GoLayoutForceDirectedLink(9) {}
                If myDataCount > myData.Length Then
                    Dim newData As GoLayoutForceDirectedLink() = New GoLayoutForceDirectedLink(myDataCount * 2 - 1) {}
                    Array.Copy(myData, 0, newData, 0, myData.Length)
                    myData = newData
                End If
                myData(i) = x
                Return i
            End Function

            ''' <summary>
            ''' Compares by reference (Is), so an element's own Equals is never called; the scan
            ''' covers the whole backing array, whose unused slots hold Nothing.
            ''' </summary>
            Public Function Contains(ByVal x As GoLayoutForceDirectedLink) As Boolean
                If myData IsNot Nothing Then
                    For i As Integer = 0 To myData.Length - 1
                        If myData(i) Is x Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Function

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return New LinkEnumerator(Me)
            End Function

            ''' <summary>
            ''' Returns the first reference-equal slot, or -1 when nothing has been added yet or the
            ''' item is absent.
            ''' </summary>
            Public Function IndexOf(ByVal x As GoLayoutForceDirectedLink) As Integer
                If myData Is Nothing Then Return -1
                For i As Integer = 0 To myData.Length - 1
                    If myData(i) Is x Then
                        Return i
                    End If
                Next
                Return -1
            End Function

            ''' <summary>
            ''' Out-of-range indexes are ignored. Removing index 1 of 4 items copies slots 2 and 3
            ''' down to 1 and 2, drops the count to 3 and sets slot 3 to Nothing.
            ''' </summary>
            Public Sub RemoveAt(ByVal i As Integer)
                If i < 0 OrElse i >= myDataCount OrElse myData Is Nothing Then Return
                If myDataCount > i + 1 Then
                    ' Shift everything over
                    Array.Copy(myData, i + 1, myData, i, myDataCount - i - 1)
                End If
                myDataCount -= 1
                myData(myDataCount) = Nothing
            End Sub

            Public ReadOnly Property Count() As Integer
                Get
                    Return myDataCount
                End Get
            End Property

            ''' <summary>
            ''' Reads the backing array directly, so an index between Count and the capacity returns
            ''' Nothing instead of throwing.
            ''' </summary>
            Default Public ReadOnly Property Item(ByVal i As Integer) As GoLayoutForceDirectedLink
                Get
                    Return myData(i)
                End Get
            End Property

            Public Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' A value-type enumerator over a LinkArrayList; it is also IEnumerable so that For Each
        ''' can run directly over the Links property.
        ''' </summary>
        Public Structure LinkEnumerator
            Implements IEnumerator, IEnumerable

            Private myArray As LinkArrayList
            Private myIndex As Integer

            Friend Sub New(ByVal a As LinkArrayList)
                myArray = a
                myIndex = -1
                Reset()
            End Sub

            Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                ' Me is a structure, so this returns a reset copy and never moves the caller's
                ' enumerator.
                Dim n As LinkEnumerator = Me
                n.Reset()
                Return n
            End Function

            Public Function GetEnumerator() As LinkEnumerator
                Dim e As LinkEnumerator = Me
                e.Reset()
                Return e
            End Function

            Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
                Get
                    Return GetCurrent()
                End Get
            End Property

            Public ReadOnly Property Current() As GoLayoutForceDirectedLink
                Get
                    Return GetCurrent()
                End Get
            End Property

            ''' <summary>
            ''' Throws before the first MoveNext and after MoveNext has returned False, since
            ''' myIndex is then outside 0 to Count - 1.
            ''' </summary>
            Private Function GetCurrent() As GoLayoutForceDirectedLink
                If myIndex < 0 OrElse myIndex >= myArray.Count Then
                    Throw New InvalidOperationException("GoLayoutForceDirectedLink.Enumerator is not at a valid position for the ArrayList")
                End If
                Return myArray(myIndex)
            End Function

            ''' <summary>
            ''' Checks Count on every call, so an enumeration stops at the list's current length
            ''' even if it shrank meanwhile.
            ''' </summary>
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If myIndex + 1 < myArray.Count Then
                    myIndex += 1
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                myIndex = -1
            End Sub
        End Structure

        ''' <summary>
        ''' Same growth, removal and reference-comparison rules as LinkArrayList, for nodes.
        ''' </summary>
        <Serializable()> _
        Friend Class NodeArrayList
            Implements IEnumerable

            Private myData As GoLayoutForceDirectedNode()
            Private myDataCount As Integer

            Public Function Add(ByVal x As GoLayoutForceDirectedNode) As Integer
                Dim i As Integer = myDataCount
                myDataCount += 1
                If myData Is Nothing Then myData = New GoLayoutForceDirectedNode(9) {}
                If myDataCount > myData.Length Then
                    Dim newData As GoLayoutForceDirectedNode() = New GoLayoutForceDirectedNode(myDataCount * 2 - 1) {}
                    Array.Copy(myData, 0, newData, 0, myData.Length)
                    myData = newData
                End If
                myData(i) = x
                Return i
            End Function

            Public Function Contains(ByVal x As GoLayoutForceDirectedNode) As Boolean
                If myData IsNot Nothing Then
                    For i As Integer = 0 To myData.Length - 1
                        If myData(i) Is x Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Function

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return New NodeEnumerator(Me)
            End Function

            Public Function IndexOf(ByVal x As GoLayoutForceDirectedNode) As Integer
                If myData Is Nothing Then Return -1
                For i As Integer = 0 To myData.Length - 1
                    If myData(i) Is x Then
                        Return i
                    End If
                Next
                Return -1
            End Function

            Public Sub RemoveAt(ByVal i As Integer)
                If i < 0 OrElse i >= myDataCount OrElse myData Is Nothing Then Return
                If myDataCount > i + 1 Then
                    ' Shift everything over
                    Array.Copy(myData, i + 1, myData, i, myDataCount - i - 1)
                End If
                myDataCount -= 1
                myData(myDataCount) = Nothing
            End Sub

            Public ReadOnly Property Count() As Integer
                Get
                    Return myDataCount
                End Get
            End Property

            Default Public ReadOnly Property Item(ByVal i As Integer) As GoLayoutForceDirectedNode
                Get
                    Return myData(i)
                End Get
            End Property

            Public Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Node counterpart of LinkEnumerator, returned by Nodes; each For Each works on a reset
        ''' copy of the structure.
        ''' </summary>
        Public Structure NodeEnumerator
            Implements IEnumerator, IEnumerable

            Private myArray As NodeArrayList
            Private myIndex As Integer

            Friend Sub New(ByVal a As NodeArrayList)
                myArray = a
                myIndex = -1
                Reset()
            End Sub

            Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Dim n As NodeEnumerator = Me
                n.Reset()
                Return n
            End Function

            Public Function GetEnumerator() As NodeEnumerator
                Dim e As NodeEnumerator = Me
                e.Reset()
                Return e
            End Function

            Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
                Get
                    Return GetCurrent()
                End Get
            End Property

            Public ReadOnly Property Current() As GoLayoutForceDirectedNode
                Get
                    Return GetCurrent()
                End Get
            End Property

            ''' <summary>
            ''' Throws InvalidOperationException when the index is before the first item or past the
            ''' current Count.
            ''' </summary>
            Private Function GetCurrent() As GoLayoutForceDirectedNode
                If myIndex < 0 OrElse myIndex >= myArray.Count Then
                    Throw New InvalidOperationException("GoLayoutForceDirectedNode.Enumerator is not at a valid position for the ArrayList")
                End If
                Return myArray(myIndex)
            End Function

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If myIndex + 1 < myArray.Count Then
                    myIndex += 1
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                myIndex = -1
            End Sub
        End Structure

    End Class

End Namespace
