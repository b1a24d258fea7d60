Option Strict On
Option Explicit On

Imports System.Collections

Namespace GoWeb.Layout

''' <summary>
''' A network of layout nodes and links that stand in for the nodes and links
''' of a collection of GoObjects, used by the layered digraph layout.
''' </summary>
<Serializable()> _
Public Class GoLayoutLayeredDigraphNetwork
    Implements IGoLayoutNetwork

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a <c>GoLayoutLayeredDigraphNetwork</c> from a bunch of GoObjects in a GoCollection.
    ''' </summary>
    ''' <param name="collection">
    ''' The collections of nodes and links to build into a network.
    ''' </param>
    Public Sub New(ByVal collection As IGoCollection)
        ' Builds the network from IGoNode objects only, followed by the links between them.
        AddNodesAndLinksFromCollection(collection, True)
    End Sub

    Private myNetworkNodes As New NodeArrayList
    Private myNetworkLinks As New LinkArrayList
    Private myMapGoObjToNode As New Hashtable
    Private myMapGoObjToLink As New Hashtable

    ''' <summary>
    ''' A strongly typed enumerator for GoLayoutLayeredDigraphLink objects.
    ''' </summary>
    Public Structure LinkEnumerator : Implements IEnumerable
        Implements IEnumerator

        Friend Sub New(ByVal a As LinkArrayList)
            Me.myArray = a
            Me.myIndex = -1
            Me.Reset()
        End Sub

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The structure is copied, so resetting the copy leaves this enumerator's position
            ' untouched and each For Each starts before the first item.
            Dim temp As LinkEnumerator = Me
            temp.Reset()
            Return temp
        End Function

        Public Function GetEnumerator() As LinkEnumerator
            Dim temp As LinkEnumerator = Me
            temp.Reset()
            Return temp
        End Function

        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.GetCurrent
            End Get
        End Property

        Public ReadOnly Property Current() As GoLayoutLayeredDigraphLink
            Get
                Return Me.GetCurrent
            End Get
        End Property

        Private Function GetCurrent() As GoLayoutLayeredDigraphLink
            ' Current throws before the first MoveNext and after MoveNext has returned False.
            If Me.myIndex < 0 OrElse Me.myIndex >= Me.myArray.Count Then
                Throw New InvalidOperationException("GoLayoutLayeredDigraphLink.Enumerator is not at a valid position for the ArrayList")
            End If
            Return Me.myArray.Item(Me.myIndex)
        End Function

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Count is read on every step, so items added or removed during enumeration change
            ' what is visited.
            If Me.myIndex + 1 >= Me.myArray.Count Then
                Return False
            Else
                Me.myIndex += 1
                Return True
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Me.myIndex = -1
        End Sub

        Private myArray As LinkArrayList
        Private myIndex As Integer
    End Structure

    ''' <summary>
    ''' An class not intended for use by client applications.
    ''' It implements methods similar to that of the ArrayList class.
    ''' </summary>
    <Serializable()> _
    Friend Class LinkArrayList : Implements IEnumerable

        Public Function Add(ByVal x As GoLayoutLayeredDigraphLink) As Integer
            Dim i As Integer = myDataCount
            myDataCount += 1
            If Me.myData Is Nothing Then Me.myData = New GoLayoutLayeredDigraphLink(9) {}
            ' The list starts with room for 10 and doubles past the needed count when full. For
            ' example, the 11th Add grows capacity to 11 * 2 = 22 slots.
            If myDataCount > myData.Length Then
                Dim newList() As GoLayoutLayeredDigraphLink = New GoLayoutLayeredDigraphLink(myDataCount * 2 - 1) {}
                Array.Copy(Me.myData, 0, newList, 0, myData.Length)
                myData = newList
            End If
            myData(i) = x
            Return i
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.myDataCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As GoLayoutLayeredDigraphLink
            Get
                Return Me.myData(i)
            End Get
        End Property

        Public Function Contains(ByVal x As GoLayoutLayeredDigraphLink) As Boolean
            If myData IsNot Nothing Then
                ' Scans every slot of the backing array, not just the first Count, and compares by
                ' reference.
                For i As Integer = 0 To myData.Length - 1
                    If Me.myData(i) Is x Then Return True
                Next
            End If
            Return False
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Return (New LinkEnumerator(Me))
        End Function

        Public Function IndexOf(ByVal x As GoLayoutLayeredDigraphLink) As Integer
            If Me.myData Is Nothing Then Return -1
            ' Matches by reference identity and returns the first matching slot, or -1.
            For i As Integer = 0 To Me.myData.Length - 1
                If Me.myData(i) Is x Then Return i
            Next
            Return -1
        End Function

        Public Sub RemoveAt(ByVal i As Integer)
            If i < 0 OrElse i >= myDataCount OrElse Me.myData Is Nothing Then Return
            If myDataCount > i + 1 Then
                ' Shifts the items after i one slot left. For example, with 5 items and i = 1,
                ' items 2 to 4 move to 1 to 3, and slot 4 is then cleared so it holds no
                ' reference.
                Array.Copy(Me.myData, i + 1, Me.myData, i, myDataCount - i - 1)
            End If
            myDataCount -= 1
            Me.myData(myDataCount) = Nothing
        End Sub

        Public Function ToArray() As GoLayoutLayeredDigraphLink()
            ' With a count of 0 this makes an array with upper bound -1, which is an empty array.
            Dim a() As GoLayoutLayeredDigraphLink = New GoLayoutLayeredDigraphLink(myDataCount - 1) {}
            If Me.myData IsNot Nothing Then Array.Copy(Me.myData, 0, a, 0, myDataCount)
            Return a
        End Function

        Private myData() As GoLayoutLayeredDigraphLink
        Private myDataCount As Integer
    End Class

    Friend Class NetworkCountComparer : Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim netx As GoLayoutLayeredDigraphNetwork = TryCast(x, GoLayoutLayeredDigraphNetwork)
            Dim nety As GoLayoutLayeredDigraphNetwork = TryCast(y, GoLayoutLayeredDigraphNetwork)
            ' Anything that is not a network compares as equal.
            If netx Is Nothing OrElse nety Is Nothing Then Return 0
            Dim nx As Integer = netx.NodeCount
            Dim ny As Integer = nety.NodeCount
            ' A smaller node count sorts after a larger one, which gives descending order.
            If nx < ny Then
                Return 1
            ElseIf nx = ny Then
                Return 0
            Else
                Return -1
            End If
        End Function
    End Class

    ''' <summary>
    ''' A strongly typed enumerator for GoLayoutLayeredDigraphNode objects.
    ''' </summary>
    Public Structure NodeEnumerator : Implements IEnumerable
        Implements IEnumerator

        Friend Sub New(ByVal a As NodeArrayList)
            Me.myArray = a
            Me.myIndex = -1
            Me.Reset()
        End Sub

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' A copy is reset so that this enumerator's own position is not moved.
            Dim temp As NodeEnumerator = Me
            temp.Reset()
            Return temp
        End Function

        Public Function GetEnumerator() As NodeEnumerator
            Dim temp As NodeEnumerator = Me
            temp.Reset()
            Return temp
        End Function

        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.GetCurrent
            End Get
        End Property

        Public ReadOnly Property Current() As GoLayoutLayeredDigraphNode
            Get
                Return Me.GetCurrent
            End Get
        End Property

        Private Function GetCurrent() As GoLayoutLayeredDigraphNode
            ' Current is only valid between a successful MoveNext and the end of the list.
            If Me.myIndex < 0 OrElse Me.myIndex >= Me.myArray.Count Then
                Throw New InvalidOperationException("GoLayoutLayeredDigraphNode.Enumerator is not at a valid position for the ArrayList")
            End If
            Return Me.myArray.Item(Me.myIndex)
        End Function

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            If Me.myIndex + 1 >= Me.myArray.Count Then
                Return False
            Else
                Me.myIndex += 1
                Return True
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Me.myIndex = -1
        End Sub

        Private myArray As NodeArrayList
        Private myIndex As Integer
    End Structure

    ''' <summary>
    ''' An class not intended for use by client applications.
    ''' It implements methods similar to that of the ArrayList class.
    ''' </summary>
    <Serializable()> _
    Friend Class NodeArrayList : Implements IEnumerable

        Public Function Add(ByVal x As GoLayoutLayeredDigraphNode) As Integer
            Dim i As Integer = myDataCount
            myDataCount += 1
            If Me.myData Is Nothing Then Me.myData = New GoLayoutLayeredDigraphNode(9) {}
            ' Same growth rule as LinkArrayList: an initial 10 slots, then twice the needed count.
            If myDataCount > myData.Length Then
                Dim newList() As GoLayoutLayeredDigraphNode = New GoLayoutLayeredDigraphNode(myDataCount * 2 - 1) {}
                Array.Copy(Me.myData, 0, newList, 0, myData.Length)
                myData = newList
            End If
            Me.myData(i) = x
            Return i
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.myDataCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As GoLayoutLayeredDigraphNode
            Get
                Return Me.myData(i)
            End Get
        End Property

        Public Function Contains(ByVal x As GoLayoutLayeredDigraphNode) As Boolean
            If myData IsNot Nothing Then
                For i As Integer = 0 To myData.Length - 1
                    If Me.myData(i) Is x Then Return True
                Next
            End If
            Return False
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Return (New NodeEnumerator(Me))
        End Function

        Public Function IndexOf(ByVal x As GoLayoutLayeredDigraphNode) As Integer
            If Me.myData Is Nothing Then Return -1
            For i As Integer = 0 To Me.myData.Length - 1
                If Me.myData(i) Is x Then Return i
            Next
            Return -1
        End Function

        Public Sub RemoveAt(ByVal i As Integer)
            If i < 0 OrElse i >= myDataCount OrElse Me.myData Is Nothing Then Return
            If myDataCount > i + 1 Then
                ' Closes the gap left at i and clears the last slot.
                Array.Copy(Me.myData, i + 1, Me.myData, i, myDataCount - i - 1)
            End If
            myDataCount -= 1
            Me.myData(myDataCount) = Nothing
        End Sub

        Private myData() As GoLayoutLayeredDigraphNode
        Private myDataCount As Integer
    End Class
#Region "network connectivity"
    ''' <summary>
    ''' Add a network link for the given IGoLink, or update the existing one,
    ''' connecting it to the network nodes of the link's end nodes.
    ''' </summary>
    ''' <param name="ilink"></param>
    ''' <returns></returns>
    Public Function AddLink(ByVal ilink As IGoLink) As GoLayoutLayeredDigraphLink
        If ilink Is Nothing Then Return Nothing
        ' An existing network link for this GoObject is reused and only its ends are reassigned.
        ' It is not added to the link list a second time.
        Dim link As GoLayoutLayeredDigraphLink = Me.FindLink(ilink.GoObject)
        If link Is Nothing Then
            link = Me.CreateNetworkLink()
            link.GoObject = ilink.GoObject
            If ilink.FromNode IsNot Nothing Then
                ' Only an end whose GoObject is a GoGroup gets a network node. Any other end is
                ' left unset on a new link.
                Dim fromgroup As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
                If fromgroup IsNot Nothing Then
                    Dim fromnode As GoLayoutLayeredDigraphNode = Me.AddNode(fromgroup)
                    link.FromNode = fromnode
                End If
            End If
            If ilink.ToNode IsNot Nothing Then
                Dim togroup As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
                If togroup IsNot Nothing Then
                    Dim tonode As GoLayoutLayeredDigraphNode = Me.AddNode(togroup)
                    link.ToNode = tonode
                End If
            End If
            Me.AddLink(link)
            Return link
        End If

        ' For an existing link, an end whose GoObject is not a GoGroup keeps its previous node. An
        ' end that is missing on the IGoLink is set to Nothing.
        If ilink.FromNode IsNot Nothing Then
            Dim fromgroup As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
            If fromgroup IsNot Nothing Then
                Dim fromnode As GoLayoutLayeredDigraphNode = Me.AddNode(fromgroup)
                link.FromNode = fromnode
            End If
        Else
            link.FromNode = Nothing
        End If
        If ilink.ToNode IsNot Nothing Then
            Dim togroup As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
            If togroup IsNot Nothing Then
                Dim tonode As GoLayoutLayeredDigraphNode = Me.AddNode(togroup)
                link.ToNode = tonode
            End If
            Return link
        End If
        link.ToNode = Nothing
        Return link
    End Function

    ''' <summary>
    ''' Add a <c>GoLayoutLayeredDigraphLink</c> to the network and connect it
    ''' to its from and to nodes.
    ''' </summary>
    ''' <param name="link"></param>
    Public Sub AddLink(ByVal link As GoLayoutLayeredDigraphLink)
        If link Is Nothing Then Return
        Me.myNetworkLinks.Add(link)
        Dim obj As GoObject = link.GoObject
        ' Only the first link added for a GoObject is entered in the map. Later links with the
        ' same GoObject still join the link list, but FindLink keeps returning the first.
        If obj IsNot Nothing AndAlso Me.FindLink(obj) Is Nothing Then
            Me.myMapGoObjToLink.Item(obj) = link
        End If
        Dim tonode As GoLayoutLayeredDigraphNode = link.ToNode
        If tonode IsNot Nothing Then
            tonode.AddSourceLink(link)
        End If
        Dim fromnode As GoLayoutLayeredDigraphNode = link.FromNode
        If fromnode IsNot Nothing Then
            fromnode.AddDestinationLink(link)
        End If
        link.Network = Me
    End Sub

    ''' <summary>
    ''' Return the network node for the given GoObject, creating and adding
    ''' one if it does not exist yet.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function AddNode(ByVal node As GoObject) As GoLayoutLayeredDigraphNode
        If node Is Nothing Then Return Nothing
        Dim netnode As GoLayoutLayeredDigraphNode = Me.FindNode(node)
        If netnode Is Nothing Then
            netnode = Me.CreateNetworkNode()
            netnode.GoObject = node
            Me.AddNode(netnode)
        End If
        Return netnode
    End Function

    ''' <summary>
    ''' Add a <c>GoLayoutLayeredDigraphNode</c> to the network.
    ''' </summary>
    ''' <param name="node"></param>
    Public Sub AddNode(ByVal node As GoLayoutLayeredDigraphNode)
        If node Is Nothing Then Return
        Me.myNetworkNodes.Add(node)
        Dim obj As GoObject = node.GoObject
        If obj IsNot Nothing Then
            ' Unlike links, a later node with the same GoObject replaces the earlier map entry.
            Me.myMapGoObjToNode.Item(obj) = node
        End If
        node.Network = Me
    End Sub

    ''' <summary>
    ''' From the GoJ collection, add nodes and links to the network.
    ''' </summary>
    ''' <param name="collection"></param>
    ''' <param name="onlytruenodes"></param>
    Public Overridable Sub AddNodesAndLinksFromCollection(ByVal collection As IGoCollection, ByVal onlytruenodes As Boolean)
        If collection Is Nothing Then Return

        ' First pass: create every node before any link is resolved, so a link whose end comes
        ' later in the collection still finds its node.
        For Each obj As GoObject In collection
            If TypeOf obj Is IGoLink Then Continue For
            ' With onlytruenodes, only IGoNode objects become network nodes. Links are skipped
            ' here in both modes.
            If onlytruenodes AndAlso TypeOf obj IsNot IGoNode Then Continue For
            If Me.FindNode(obj) Is Nothing Then
                Dim node As GoLayoutLayeredDigraphNode = Me.CreateNetworkNode()
                node.Network = Me
                node.GoObject = obj
                Me.AddNode(node)
            End If
        Next obj

        For Each obj As GoObject In collection
            Dim link As IGoLink = TryCast(obj, IGoLink)
            If link Is Nothing Then Continue For
            Dim i1 As IGoPort = link.FromPort
            Dim i2 As IGoPort = link.ToPort
            If i1 Is Nothing OrElse i2 Is Nothing Then Continue For
            If i1.GoObject Is Nothing OrElse i2.GoObject Is Nothing Then Continue For
            ' A GoObject that already has a network link is not linked again.
            If Me.FindLink(obj) IsNot Nothing Then Continue For

            ' Climbs from the port's GoObject through its parents to the nearest object that has a
            ' network node. If none is found, v1 ends at the topmost parent, FindNode returns
            ' Nothing and the link is skipped below.
            Dim v1 As GoObject = i1.GoObject
            Do While v1.Parent IsNot Nothing
                If Me.FindNode(v1) IsNot Nothing Then Exit Do
                v1 = v1.Parent
            Loop
            Dim v2 As GoObject = i2.GoObject
            Do While v2.Parent IsNot Nothing
                If Me.FindNode(v2) IsNot Nothing Then Exit Do
                v2 = v2.Parent
            Loop
            ' Both ports resolve to the same node, so the link would be a self-link. It is not
            ' added.
            If v1 Is v2 Then Continue For

            Dim n1 As GoLayoutLayeredDigraphNode = Me.FindNode(v1)
            Dim n2 As GoLayoutLayeredDigraphNode = Me.FindNode(v2)
            If n1 IsNot Nothing AndAlso n2 IsNot Nothing Then
                Me.LinkNodes(n1, n2, obj)
            End If
        Next obj
    End Sub

    ' Network Construction

    ''' <summary>
    ''' Create a new network link that is referred to by the GoLayoutLayeredDigraphLinks
    ''' of a GoLayout and which acts as a proxy for some real link.
    ''' </summary>
    ''' <returns>
    ''' Creates a <c>GoLayoutLayeredDigraphLink</c>.
    ''' </returns>
    Public Overridable Function CreateNetworkLink() As GoLayoutLayeredDigraphLink
        Return New GoLayoutLayeredDigraphLink
    End Function

    ''' <summary>
    ''' Create a new network node that is referred to by the GoLayoutLayeredDigraphNodes
    ''' of a GoLayout and which acts as a proxy for some real node.
    ''' </summary>
    ''' <returns>
    ''' Creates a <c>GoLayoutLayeredDigraphNode</c>.
    ''' </returns>
    Public Overridable Function CreateNetworkNode() As GoLayoutLayeredDigraphNode
        Return New GoLayoutLayeredDigraphNode
    End Function

    ''' <summary>
    ''' This method deletes any GoLayoutLayeredDigraphNodes that have no GoObject,
    ''' i.e. that were created internally in the course of the Layout;
    ''' it also deletes any GoLayoutLayeredDigraphLinks that have no GoObject.
    ''' </summary>
    ''' <remarks>
    ''' This method is called at the beginning of <see cref="SplitIntoSubNetworks"></see>.
    ''' </remarks>
    Public Sub DeleteArtificialNodes()
        Dim TmpNodesList As NodeArrayList = New NodeArrayList

        ' First, get a list of all artificial nodes
        For Each node As GoLayoutLayeredDigraphNode In Me.Nodes
            If node.GoObject Is Nothing Then
                TmpNodesList.Add(node)
            End If
        Next node

        ' Then, delete these artificial nodes
        For Each node As GoLayoutLayeredDigraphNode In TmpNodesList
            Me.DeleteNode(node)
        Next node

        Dim TmpLinksList As LinkArrayList = New LinkArrayList

        ' First, get a list of all links that have no GoObject
        For Each link As GoLayoutLayeredDigraphLink In Me.Links
            If link.GoObject Is Nothing Then
                TmpLinksList.Add(link)
            End If
        Next link

        ' Then, delete these links
        For Each link As GoLayoutLayeredDigraphLink In TmpLinksList
            Me.DeleteLink(link)
        Next link
    End Sub

    ''' <summary>
    ''' Delete the network link that is associated with some IGoLink.
    ''' </summary>
    Public Sub DeleteLink(ByVal ilink As IGoLink)
        If ilink Is Nothing Then Return
        Dim link As GoLayoutLayeredDigraphLink = Me.FindLink(ilink.GoObject)
        If link IsNot Nothing Then
            Me.DeleteLink(link)
        End If
    End Sub
    ''' <summary>
    ''' Delete a <c>GoLayoutLayeredDigraphLink</c> from the network and
    ''' disconnect it from its nodes.
    ''' </summary>
    Public Sub DeleteLink(ByVal link As GoLayoutLayeredDigraphLink)
        If link Is Nothing Then Return
        Dim tonode As GoLayoutLayeredDigraphNode = link.ToNode
        If tonode IsNot Nothing Then
            tonode.DeleteSourceLink(link)
        End If
        Dim fromnode As GoLayoutLayeredDigraphNode = link.FromNode
        If fromnode IsNot Nothing Then
            fromnode.DeleteDestinationLink(link)
        End If
        Me.RemoveLink(link)
    End Sub

    ''' <summary>
    ''' Delete the network node that is associated with some GoObject.
    ''' </summary>
    ''' <param name="node"></param>
    Public Sub DeleteNode(ByVal node As GoObject)
        If node Is Nothing Then Return
        Dim netnode As GoLayoutLayeredDigraphNode = Me.FindNode(node)
        If netnode IsNot Nothing Then
            Me.DeleteNode(netnode)
        End If
    End Sub
    ''' <summary>
    ''' Delete a <c>GoLayoutLayeredDigraphNode</c> from the network,
    ''' together with all of its links.
    ''' </summary>
    ''' <param name="node"></param>
    Public Sub DeleteNode(ByVal node As GoLayoutLayeredDigraphNode)
        If node Is Nothing Then Return
        Dim pos As Integer = Me.myNetworkNodes.IndexOf(node)
        If pos = -1 Then Return

        ' RemoveNode clears node.Network first. The node's own link lists are then emptied through
        ' DeleteLink.
        Me.RemoveNode(node, pos)

        Dim tmp As LinkArrayList = node.SourceLinksList
        ' The loop walks backwards so that indices stay valid if DeleteLink shrinks this list as
        ' it goes.
        For i As Integer = tmp.Count - 1 To 0 Step -1
            Dim link As GoLayoutLayeredDigraphLink = tmp.Item(i)
            Me.DeleteLink(link)
        Next i
        tmp = node.DestinationLinksList
        For i As Integer = tmp.Count - 1 To 0 Step -1
            Dim link As GoLayoutLayeredDigraphLink = tmp.Item(i)
            Me.DeleteLink(link)
        Next i
    End Sub

    ''' <summary>
    ''' Get rid of any links to itself
    ''' </summary>
    Public Sub DeleteSelfLinks()
        Dim templinks As New LinkArrayList
        For Each link As GoLayoutLayeredDigraphLink In Me.Links
            If link.FromNode Is link.ToNode Then
                templinks.Add(link)
            End If
        Next
        For i As Integer = 0 To templinks.Count - 1
            Me.DeleteLink(templinks(i))
        Next
    End Sub

    Friend Sub DeleteUselessLinks()
        Dim tmp As New LinkArrayList
        For Each link As GoLayoutLayeredDigraphLink In Me.Links
            If link.FromNode Is Nothing OrElse link.ToNode Is Nothing Then
                tmp.Add(link)
            End If
        Next link
        For i As Integer = 0 To tmp.Count - 1
            Me.DeleteLink(tmp(i))
        Next i
    End Sub

    ''' <summary>
    ''' Find a network link that refers to a given GoObject,
    ''' returning null if not found.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Function FindLink(ByVal obj As GoObject) As GoLayoutLayeredDigraphLink
        ' A missing key in a Hashtable yields Nothing, so an unknown GoObject gives Nothing here
        ' too.
        If obj Is Nothing Then
            Return Nothing
        Else
            Return TryCast(Me.GoObjToLinkMap.Item(obj), GoLayoutLayeredDigraphLink)
        End If
    End Function
    ''' <summary>
    ''' Find a network node that refers to a given GoObject,
    ''' returning null if not found.
    ''' </summary>
    ''' <param name="obj">
    ''' A GoObject associated with a <c>GoLayoutLayeredDigraphNode</c>
    ''' </param>
    ''' <returns></returns>
    Public Function FindNode(ByVal obj As GoObject) As GoLayoutLayeredDigraphNode
        If obj Is Nothing Then
            Return Nothing
        Else
            Return TryCast(myMapGoObjToNode.Item(obj), GoLayoutLayeredDigraphNode)
        End If
    End Function

    ''' <summary>
    ''' Add the GoObjects that the network's nodes and links refer to
    ''' to the given collection, creating a new collection if none is given,
    ''' and return the collection.
    ''' </summary>
    Public Function GetNodesAndLinks(ByVal coll As IGoCollection) As IGoCollection
        If coll Is Nothing Then
            ' With no collection given, results go into a new GoSelection.
            coll = New GoSelection(Nothing)
        End If
        For Each vertex As GoLayoutLayeredDigraphNode In Me.Nodes
            Dim obj As GoObject = vertex.GoObject
            ' The Contains check keeps a GoObject that is shared by several network objects from
            ' being added twice.
            If obj IsNot Nothing AndAlso Not coll.Contains(obj) Then
                coll.Add(obj)
            End If
        Next
        For Each link As GoLayoutLayeredDigraphLink In Me.Links
            Dim obj As GoObject = link.GoObject
            If obj IsNot Nothing AndAlso Not coll.Contains(obj) Then
                coll.Add(obj)
            End If
        Next
        Return coll
    End Function

    ''' <summary>
    ''' Answer whether a node has no links at all.
    ''' </summary>
    Friend Shared Function IsSingleton(ByVal n As GoLayoutLayeredDigraphNode) As Boolean
        ' Counts links in both directions. A node with any self-link would not count as a
        ' singleton.
        If n.SourceLinksList.Count > 0 Then Return False
        If n.DestinationLinksList.Count > 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Make a new network link between two
    ''' <c>GoLayoutLayeredDigraphNodes</c>, associating the given GoObject with
    ''' the new link.
    ''' </summary>
    ''' <param name="fromNode"></param>
    ''' <param name="toNode"></param>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Function LinkNodes(ByVal fromNode As GoLayoutLayeredDigraphNode, ByVal toNode As GoLayoutLayeredDigraphNode, ByVal obj As GoObject) As GoLayoutLayeredDigraphLink
        ' Both nodes must already belong to this network. Otherwise no link is made and Nothing is
        ' returned.
        If fromNode IsNot Nothing AndAlso toNode IsNot Nothing AndAlso
           fromNode.Network Is Me AndAlso toNode.Network Is Me Then
            Dim link As GoLayoutLayeredDigraphLink = CreateNetworkLink()
            link.GoObject = obj
            link.FromNode = fromNode
            link.ToNode = toNode
            Me.AddLink(link)
            Return link
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Remove all nodes and links from the network.
    ''' </summary>
    Public Sub RemoveAllNodesAndLinks()
        ' The containers are replaced rather than cleared, so lists obtained earlier through
        ' NodesArray or LinksArray keep their old contents.
        myNetworkNodes = New NodeArrayList
        myNetworkLinks = New LinkArrayList
        myMapGoObjToNode = New Hashtable
        myMapGoObjToLink = New Hashtable
    End Sub

    Friend Sub RemoveLink(ByVal link As GoLayoutLayeredDigraphLink)
        If link Is Nothing Then Return
        Dim pos As Integer = Me.myNetworkLinks.IndexOf(link)
        If pos = -1 Then Return
        Me.myNetworkLinks.RemoveAt(pos)
        Dim obj As GoObject = link.GoObject
        If obj IsNot Nothing Then
            ' The map entry is removed only if it points to this link, so removing a later
            ' duplicate leaves the first link findable.
            If Me.FindLink(obj) Is link Then
                Me.myMapGoObjToLink.Remove(obj)
            End If
        End If
        link.Network = Nothing
    End Sub
    Friend Sub RemoveNode(ByVal node As GoLayoutLayeredDigraphNode, ByVal pos As Integer)
        If node Is Nothing Then Return
        ' A negative pos means the index is unknown. If the node is not in the list, IndexOf gives
        ' -1 and RemoveAt returns without removing it, but the map entry is still removed and
        ' Network is still cleared.
        If pos < 0 Then pos = Me.myNetworkNodes.IndexOf(node)
        Me.myNetworkNodes.RemoveAt(pos)
        Dim obj As GoObject = node.GoObject
        If obj IsNot Nothing Then
            Me.myMapGoObjToNode.Remove(obj)
        End If
        node.Network = Nothing
    End Sub

    ''' <summary>
    ''' Reverse the link's direction and update the source and destination links
    ''' of its from and to nodes.
    ''' </summary>
    ''' <param name="link"></param>
    Public Sub ReverseLink(ByVal link As GoLayoutLayeredDigraphLink)
        If link Is Nothing Then Return
        Dim fromnode As GoLayoutLayeredDigraphNode = link.FromNode
        Dim tonode As GoLayoutLayeredDigraphNode = link.ToNode
        If fromnode Is Nothing OrElse tonode Is Nothing Then Return

        ' remove existing relationships
        fromnode.DeleteDestinationLink(link)
        tonode.DeleteSourceLink(link)

        ' reverse the link
        link.ReverseLink()

        ' add new relationships
        fromnode.AddSourceLink(link)
        tonode.AddDestinationLink(link)
    End Sub

    ''' <summary>
    ''' Split this network into non-intersecting connected
    ''' sub-networks, sorted by decreasing node count.
    ''' </summary>
    Public Function SplitIntoSubNetworks() As IEnumerator
        ' Remove all artificial nodes, useless links(a link with a source node that 
        ' isn't connected to a proper node) and all reflexive links before splitting 
        ' the network
        Me.DeleteArtificialNodes()
        ' Removing artificial nodes first can leave links with a missing end. Those are cleared
        ' next, before self-links, so that every link left has two real ends.
        Me.DeleteUselessLinks()
        ' A self-link alone would make its node look non-singleton. Removing self-links lets such
        ' a node stay behind as a singleton instead of forming a one-node sub-network.
        Me.DeleteSelfLinks()
        Dim nets As New ArrayList
        Dim bFound As Boolean = True
        ' Each pass moves one connected component out of this network into a new one and then
        ' rescans from the start. The loop ends when every remaining node is a singleton, so
        ' isolated nodes stay in this network and never appear in any returned sub-network.
        While bFound
            bFound = False
            For Each it As GoLayoutLayeredDigraphNode In Me.Nodes
                If Not IsSingleton(it) Then
                    Dim v As New GoLayoutLayeredDigraphNetwork
                    nets.Add(v)
                    TraverseSubnet(v, it)
                    bFound = True
                    Exit For
                End If
            Next it
        End While
        ' The comparer puts larger node counts first, so the largest component comes first.
        ' ArrayList.Sort is not stable, so sub-networks with equal node counts may come back in
        ' any order.
        nets.Sort(New NetworkCountComparer)
        Return nets.GetEnumerator
    End Function
    ''' <summary>
    ''' Moves the node and every link reachable from it into net by depth-first recursion. A node
    ''' whose Network is already net is skipped, which stops the recursion at cycles and at nodes
    ''' reached by another path.
    ''' </summary>
    Private Sub TraverseSubnet(ByVal net As GoLayoutLayeredDigraphNetwork, ByVal n As GoLayoutLayeredDigraphNode)
        If n Is Nothing OrElse n.Network Is net Then Return
        ' A pos of -1 makes RemoveNode look up the node's index itself.
        Me.RemoveNode(n, -1)
        net.AddNode(n)
        For Each it As GoLayoutLayeredDigraphLink In n.SourceLinks
            ' A link already added to net was reached from its other end. Skipping it keeps the
            ' link from being moved twice.
            If it.Network IsNot net Then
                ' The link is taken out of this network before net.AddLink sets its Network to
                ' net. That new Network is what the check above tests.
                Me.RemoveLink(it)
                net.AddLink(it)
                Me.TraverseSubnet(net, it.FromNode)
            End If
        Next it
        For Each it As GoLayoutLayeredDigraphLink In n.DestinationLinks
            If it.Network IsNot net Then
                Me.RemoveLink(it)
                net.AddLink(it)
                Me.TraverseSubnet(net, it.ToNode)
            End If
        Next it
    End Sub
#End Region ' network connectivity

#Region "networks and layout graph objects"

    ''' <summary>
    ''' This is a mapping (Hashtable) between Go Objects and the 
    ''' network links. 
    ''' </summary>
    Protected ReadOnly Property GoObjToLinkMap() As Hashtable
        Get
            Return myMapGoObjToLink
        End Get
    End Property
    ''' <summary>
    ''' This is a mapping (Hashtable) between the Go Objects and the 
    ''' network nodes.  The key is the GoObject that the GoLayoutLayeredDigraphNode
    ''' refers to.
    ''' </summary>
    Protected ReadOnly Property GoObjToNodeMap() As Hashtable
        Get
            Return myMapGoObjToNode
        End Get
    End Property

    '''<summary>
    '''The layout that this network is associated with.
    '''</summary>
    Public Property Layout() As GoLayoutTree Implements IGoLayoutNetwork.Layout
        Get
            Return myLayout
        End Get
        Set(ByVal value As GoLayoutTree)
            myLayout = value
        End Set
    End Property
    Private myLayout As GoLayoutTree

    ''' <summary>
    ''' Answer the count of links in the network.
    ''' </summary>
    Public ReadOnly Property LinkCount() As Integer
        Get
            Return myNetworkLinks.Count
        End Get
    End Property
    ''' <summary>
    ''' Answer an enumerator over the links in the network.
    ''' </summary>
    Public ReadOnly Property Links() As LinkEnumerator
        Get
            Return New LinkEnumerator(myNetworkLinks)
        End Get
    End Property
    ''' <summary>
    ''' Answer the links array, so that it can be asked whether
    ''' it contains a link--something an enumeration cannot answer.
    ''' </summary>
    Friend ReadOnly Property LinksArray() As LinkArrayList
        Get
            Return myNetworkLinks
        End Get
    End Property

    ''' <summary>
    ''' Answer how many nodes are in the network.
    ''' </summary>
    ''' <value>
    ''' Answers how many nodes are in the network.
    ''' </value>
    Public ReadOnly Property NodeCount() As Integer
        Get
            Return myNetworkNodes.Count
        End Get
    End Property
    ''' <summary>
    ''' Answer an enumerator over the nodes in the network.
    ''' </summary>
    Public ReadOnly Property Nodes() As NodeEnumerator
        Get
            Return New NodeEnumerator(myNetworkNodes)
        End Get
    End Property
    ''' <summary>
    ''' Answer the nodes array of the network.
    ''' </summary>
    Friend ReadOnly Property NodesArray() As NodeArrayList
        Get
            Return myNetworkNodes
        End Get
    End Property
#End Region ' networks and layout graph objects

#Region "Explicit IGoLayoutNetwork implementation"
    ''' <summary>
    ''' Returns the typed network link through the interface. Nothing is passed through for a null
    ''' link.
    ''' </summary>
    Private Function IGoLayoutNetwork_AddLink(ByVal link As IGoLink) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.AddLink
        Return Me.AddLink(link)
    End Function

    Private Function IGoLayoutNetwork_AddNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.AddNode
        Return Me.AddNode(node)
    End Function

    Private Function IGoLayoutNetwork_FindLink(ByVal obj As GoObject) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.FindLink
        Return Me.FindLink(obj)
    End Function

    Private Function IGoLayoutNetwork_FindNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.FindNode
        Return Me.FindNode(node)
    End Function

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
#End Region ' Explicit IGoLayoutNetwork implementation

End Class

End Namespace
