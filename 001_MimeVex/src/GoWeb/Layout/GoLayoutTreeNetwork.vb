Option Strict
Option Explicit

Namespace GoWeb.Layout

	'''<summary>
	'''  @exclude GoLayoutNetwork maintains the nodes and links
	'''  on which the tree layout algorithm works.
	'''  Basically it is just a wrapper for two collections of nodes and links,
	'''  but it also maintains a dictionary for looking up network nodes
	'''  and link given a GoObject.
	'''</summary>

	<Serializable()> Public Class GoLayoutTreeNetwork
		Implements IGoLayoutNetwork

#Region "Constructors"

		Public Sub New()
			myNetworkNodes = New NodeArrayList()
			myNetworkLinks = New LinkArrayList()
			myMapGoObjToNode = New Hashtable()
			myMapGoObjToLink = New Hashtable()
		End Sub

		Public Sub New(ByVal collection As IGoCollection)
			myNetworkNodes = New NodeArrayList()
			myNetworkLinks = New LinkArrayList()
			myMapGoObjToNode = New Hashtable()
			myMapGoObjToLink = New Hashtable()
			AddNodesAndLinksFromCollection(collection, True)
		End Sub

#End Region

#Region "Properties"

		Public Property Layout() As GoLayoutTree Implements IGoLayoutNetwork.Layout
			Get
				Return myLayout
			End Get
			Set(ByVal value As GoLayoutTree)
				myLayout = value
			End Set
		End Property

		''' <summary>
		''' A collection of the nodes that make up the network
		''' </summary>
		Public ReadOnly Property Nodes() As NodeEnumerator
			Get
				' The enumerator reads the live list, not a snapshot.
				Return New NodeEnumerator(myNetworkNodes)
			End Get
		End Property

		''' <summary>
		''' A collection of the links that make up the network
		''' </summary>
		Public ReadOnly Property Links() As LinkEnumerator
			Get
				Return New LinkEnumerator(myNetworkLinks)
			End Get
		End Property

		Friend ReadOnly Property NodesArray() As NodeArrayList
			Get
				Return myNetworkNodes
			End Get
		End Property

		Friend ReadOnly Property LinksArray() As LinkArrayList
			Get
				Return myNetworkLinks
			End Get
		End Property

		''' <summary>
		''' The number of nodes in the network
		''' </summary>
		Public ReadOnly Property NodeCount() As Integer
			Get
				Return myNetworkNodes.Count
			End Get
		End Property

		''' <summary>
		''' The number of links in the network
		''' </summary>
		Public ReadOnly Property LinkCount() As Integer
			Get
				Return myNetworkLinks.Count
			End Get
		End Property

		Private ReadOnly Property IGoLayoutNetwork_Nodes() As IEnumerable Implements IGoLayoutNetwork.Nodes
			Get
				Return New NodeEnumerator(myNetworkNodes)
			End Get
		End Property

		Private ReadOnly Property IGoLayoutNetwork_Links() As IEnumerable Implements IGoLayoutNetwork.Links
			Get
				Return New LinkEnumerator(myNetworkLinks)
			End Get
		End Property

#End Region

#Region "implementation of hooks"
		''' <summary>
		''' @exclude Also build up a map from GoObject to GoLayoutTreeNode
		'''</summary>
		Public Overridable Sub AddNodesAndLinksFromCollection(ByVal collection As IGoCollection, ByVal onlytruenodes As Boolean)
			If collection Is Nothing Then
				Return
			End If
			' All nodes are added in a first pass so the link pass can find both ends, wherever
			' the links sit in the collection.
			For Each node As GoObject In collection 'foreach node
				If TypeOf node Is IGoLink Then Continue For
				' With onlytruenodes, only IGoNode objects become network nodes. The constructor
				' that takes a collection always passes True.
				If onlytruenodes AndAlso Not (TypeOf node Is IGoNode) Then Continue For

				' Objects already mapped are not added again, so overlapping collections still
				' give one node per object.
				If FindNode(node) Is Nothing Then 'Then if it has not been added, add it 
					Dim treenode As GoLayoutTreeNode = CreateNetworkNode()
					treenode.Network = Me
					treenode.GoObject = node
					AddNode(treenode)
				End If
			Next node
			For Each link As GoObject In collection 'for each link
				Dim gl As IGoLink = TryCast(link, IGoLink)
				If (Not gl Is Nothing) Then
					Dim frompt As IGoPort = gl.FromPort
					Dim topt As IGoPort = gl.ToPort
					' Links with an unbound end, or with a port that has no GoObject, are skipped,
					' so this pass never adds a link with a missing end.
					If (Not frompt Is Nothing) AndAlso (Not topt Is Nothing) AndAlso Not frompt.GoObject Is Nothing AndAlso Not topt.GoObject Is Nothing Then  'Then if both of its ports are bound 
						If (Not (FindLink(link) Is Nothing)) Then 'Then if already added skip the link
							Continue For
						End If


						Dim fromnode As GoObject = frompt.GoObject
						' The walk stops at the first object that has a network node, or at a
						' top-level object. If that top-level object has no node, FindNode below
						' returns Nothing and the link is skipped.
						While fromnode.Parent IsNot Nothing ' Then walk up from the port to the nearest object that is a network node
							If FindNode(fromnode) IsNot Nothing Then
								Exit While ' if found a parent node and end the loop
							End If
							fromnode = fromnode.Parent
						End While

						Dim tonode As GoObject = topt.GoObject
						While tonode.Parent IsNot Nothing ' Then walk up from the port to the nearest object that is a network node
							If Not FindNode(tonode) Is Nothing Then
								Exit While ' if found a parent node and end the loop
							End If
							tonode = tonode.Parent
						End While

						' When both ports resolve to the same node the link would be a self link,
						' so it is not added.
						If fromnode IsNot tonode Then 'Then find two nodes, possible bind and add the link object as the network link object 
							Dim fromntreenode As GoLayoutTreeNode = FindNode(fromnode)
							Dim tontreenode As GoLayoutTreeNode = FindNode(tonode)
							If Not fromntreenode Is Nothing AndAlso Not tontreenode Is Nothing Then  'Then if both nodes exist link them
								' LinkNodes also requires both nodes to belong to this network.
								LinkNodes(fromntreenode, tontreenode, link)
							End If
						End If

					End If
				End If
			Next link
		End Sub

		''' <summary>
		''' @exclude Create new network nodes -- this can be overridden.
		'''</summary>
		Public Overridable Function CreateNetworkNode() As GoLayoutTreeNode
			Return New GoLayoutTreeNode()
		End Function

		''' <summary>
		''' @exclude Create new network links -- this can be overridden.
		'''</summary>
		Public Overridable Function CreateNetworkLink() As GoLayoutTreeLink
			Return New GoLayoutTreeLink()
		End Function
#End Region




#Region "Methods"

		''' <summary>
		''' Create a new network node for an object, add it to the network,
		''' map the object to the node, and fill the new node with information. 
		''' If a node for this object already exists, it returns the existing node.
		'''</summary>
		Public Function AddNode(ByVal node As GoObject) As GoLayoutTreeNode
			If node Is Nothing Then
				Return Nothing
			End If
			' Check to see if the node has already been added
			Dim n As GoLayoutTreeNode = FindNode(node)
			If n Is Nothing Then 'Then if it has not yet been added 
				' create the new node
				n = CreateNetworkNode()
				' Save the GraphObject w/n the GoLayoutTreeNode because
				' the real graph node information is stored in the GraphObject
				n.GoObject = node
				' AddNode also sets the node's Network.
				AddNode(n)
			End If
			Return n
		End Function

		''' <summary>
		''' @exclude Add a node to the network.
		'''</summary>
		Public Sub AddNode(ByVal node As GoLayoutTreeNode)
			If node IsNot Nothing Then
				' There is no duplicate check here, so adding the same node twice lists it twice.
				' Callers check FindNode first. The map keeps the last node added for an object.
				myNetworkNodes.Add(node) 'adds the node to the network
				' maybe needed for quicker access
				Dim obj As GoObject = node.GoObject
				If Not obj Is Nothing Then
					myMapGoObjToNode(obj) = node 'maybe add it to the table if not already in there
				End If
				node.Network = Me
			End If
		End Sub

		Private Function IGoLayoutNetwork_AddNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.AddNode
			Return AddNode(node)
		End Function

		''' <summary>
		''' @exclude Add a link to the network, register it with its nodes
		''' and map its object to the link.
		'''</summary>
		Public Sub AddLink(ByVal link As GoLayoutTreeLink)
			If link IsNot Nothing Then
				myNetworkLinks.Add(link) 'updates the collection 
				' maybe needed for quicker access
				Dim obj As GoObject = link.GoObject 'maybe updates the table 
				' The map keeps the first link added for an object. A later link with the same
				' GoObject is listed but is not found by FindLink.
				If (Not (obj) Is Nothing AndAlso (FindLink(obj) Is Nothing)) Then
					myMapGoObjToLink(obj) = link
				End If
				' A link is a source link of its ToNode and a destination link of its FromNode.
				' ReverseLink, DeleteLink and TraverseSubnet rely on this pairing.
				Dim toN As GoLayoutTreeNode = link.ToNode
				If Not toN Is Nothing Then 'Maybe update the tonode
					toN.AddSourceLink(link)
				End If
				Dim fromN As GoLayoutTreeNode = link.FromNode
				If Not fromN Is Nothing Then 'Maybe update the fromnode
					fromN.AddDestinationLink(link)
				End If
				link.Network = Me
			End If
		End Sub

		''' <summary>
		''' Delete the tree node for a GoObject from the network.
		''' </summary>
		Public Sub DeleteNode(ByVal node As GoObject)
			If node Is Nothing Then
				Return
			End If
			Dim treenode As GoLayoutTreeNode = FindNode(node)
			If treenode IsNot Nothing Then
				DeleteNode(treenode)
			End If
		End Sub

		''' <summary>
		''' Delete a tree node from the network together with
		''' all links connected to it.
		''' This removes the tree node from the network
		''' but does not change the GoObject in any way.
		''' </summary>
		Public Sub DeleteNode(ByVal node As GoLayoutTreeNode)

			' find node
			If node Is Nothing Then
				Return
			End If
			' remove from network
			Dim i As Integer = myNetworkNodes.IndexOf(node)
			If i <> -1 Then
				' The node leaves the list and map before its links are deleted. A node not in
				' this network is left untouched, links included.
				RemoveNode(node, i)

				' remove all links connected with the node
				Dim links As LinkArrayList = node.SourceLinksList
				' Counting down keeps the remaining indices valid if DeleteLink shrinks this list
				' while it is walked.
				For j As Integer = links.Count - 1 To 0 Step -1
					Dim alink As GoLayoutTreeLink = links(j)
					DeleteLink(alink)
				Next j

				links = node.DestinationLinksList
				For j As Integer = links.Count - 1 To 0 Step -1
					Dim alink As GoLayoutTreeLink = links(j)
					DeleteLink(alink)
				Next j
			End If
		End Sub

		''' <summary>
		''' @exclude Remove a node from the network.
		'''</summary>
		Friend Sub RemoveNode(ByVal node As GoLayoutTreeNode, ByVal pos As Integer)
			If node IsNot Nothing Then
				' A negative pos means the index is looked up. If the node is absent, IndexOf
				' gives -1 and RemoveAt ignores it, but the map entry and Network are still
				' cleared.
				If pos < 0 Then
					pos = myNetworkNodes.IndexOf(node)
				End If
				myNetworkNodes.RemoveAt(pos) 'remove it from the collection 
				'Maybe remove it from the table 
				Dim obj As GoObject = node.GoObject
				If obj IsNot Nothing Then
					myMapGoObjToNode.Remove(obj)
				End If
				' Only the node leaves here. Its links stay in the node lists and in the network,
				' so callers must delete or move them.
				node.Network = Nothing
			End If
		End Sub

		Private Sub TraverseSubnet(ByVal net As GoLayoutTreeNetwork, ByVal n As GoLayoutTreeNode)
			' A node whose Network is already net has been visited. This stops the recursion on
			' cycles and on links walked from both ends.
			If (n IsNot Nothing) AndAlso Not (CObj(n.Network) Is net) Then
				RemoveNode(n, -1) 'Then if current .network is not the provided net, move to same net 
				net.AddNode(n)
				' Source links are the links that end at n, because AddLink registers a link with
				' its ToNode as a source link. The walk therefore goes to FromNode here and to
				' ToNode for destination links.
				Dim ls As GoLayoutTreeNetwork.LinkEnumerator = n.SourceLinks
				While (ls.MoveNext())
					Dim sl As GoLayoutTreeLink = ls.Current
					If Not (CObj(sl.Network) Is net) Then 'Then for each source link not of this network move it to the current net and traverse
						' RemoveLink only takes the link out of this network's list and map. The
						' node's own source and destination lists stay intact, so the enumeration
						' over them is undisturbed.
						RemoveLink(sl)
						net.AddLink(sl)
						TraverseSubnet(net, sl.FromNode)
					End If
				End While
				ls = n.DestinationLinks
				While (ls.MoveNext())
					Dim sl As GoLayoutTreeLink = ls.Current
					If Not (CObj(sl.Network) Is net) Then 'Then for each destination link not of this network move it to the current net and traverse
						RemoveLink(sl)
						net.AddLink(sl)
						TraverseSubnet(net, sl.ToNode)
					End If
				End While
			End If
		End Sub

		Friend Shared Function IsSingleton(ByVal n As GoLayoutTreeNode) As Boolean
			If (n.SourceLinksList.Count > 0) Then 'Then check to see if is source links 
				Return False
			End If
			If (n.DestinationLinksList.Count > 0) Then 'Then check to see if is destinationlists 
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Move each group of connected nodes into a subnetwork of its own
		''' and return the subnetworks, the largest first.
		''' Nodes without links stay in this network as singletons.
		'''</summary>
		Public Function SplitIntoSubNetworks() As IEnumerator
			' Cleanup runs before splitting. Nodes without a GoObject go first, then links missing
			' an end, then self links. A leftover self link would make a lone node look
			' non-singleton and give it a one-node subnetwork.
			DeleteArtificialNodes()
			DeleteUselessLinks()
			DeleteSelfLinks()

			Dim subnets As New ArrayList
			Dim foundarrangement As Boolean = True
			While foundarrangement
				foundarrangement = False
				Dim ns As NodeEnumerator = Me.Nodes
				While ns.MoveNext()
					Dim n As GoLayoutTreeNode = ns.Current 'Assume the subnet has some links 
					' A node with any link starts a new subnetwork. Singletons are skipped and
					' stay in this network.
					If (Not IsSingleton(n)) Then 'Then create a subnet
						Dim net As GoLayoutTreeNetwork = New GoLayoutTreeNetwork()
						subnets.Add(net)
						TraverseSubnet(net, n) 'Move the connected nodes and links into the subnet
						foundarrangement = True
						' TraverseSubnet has removed nodes from this network's list, which shifts
						' positions under the enumerator, so the scan starts over from the first
						' node. The outer loop ends on a pass that finds only singletons.
						Exit While
					End If
				End While
			End While

			' The comparer orders by descending NodeCount. ArrayList.Sort is not stable, so
			' subnetworks of equal size come back in no set order.
			subnets.Sort(New NetworkCountComparer())
			Return subnets.GetEnumerator()
		End Function

		Friend Class NetworkCountComparer
			Implements IComparer
			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				Dim net1 As GoLayoutTreeNetwork = TryCast(x, GoLayoutTreeNetwork)
				Dim net2 As GoLayoutTreeNetwork = TryCast(y, GoLayoutTreeNetwork)
				If (net1 Is Nothing OrElse net2 Is Nothing) Then
					Return 0
				End If
				' The comparison is reversed to give descending order: counts 3 and 7 give 1,
				' which puts the 7-node network first.
				If (net1.NodeCount < net2.NodeCount) Then
					Return 1
				ElseIf (net1.NodeCount = net2.NodeCount) Then
					Return 0
				Else
					Return -1
				End If
			End Function
		End Class

		''' <summary>
		''' Link two nodes in the network.
		'''</summary>
		Public Function LinkNodes(ByVal fromNode As GoLayoutTreeNode, ByVal toNode As GoLayoutTreeNode, ByVal obj As GoObject) As GoLayoutTreeLink
			' Both nodes must already belong to this network, otherwise Nothing is returned and
			' nothing is added. There is no check for an existing link between them, so repeated
			' calls add parallel links.
			If (fromNode IsNot Nothing) AndAlso (toNode IsNot Nothing) AndAlso (CObj(fromNode.Network) Is Me) AndAlso (CObj(toNode.Network) Is Me) Then
				Dim link As GoLayoutTreeLink = CreateNetworkLink()
				link.GoObject = obj
				link.FromNode = fromNode
				link.ToNode = toNode
				AddLink(link)
				Return link
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Create a new network link for an object, add it to the network,
		''' map the object to the link, and fill the new link with information. 
		''' If a link for this object already exists, it returns the existing link.
		'''</summary>

		Public Function AddLink(ByVal ilink As IGoLink) As GoLayoutTreeLink
			If ilink Is Nothing Then
				Return Nothing
			End If
			' Check to see if the link has already been added
			Dim link As GoLayoutTreeLink = FindLink(ilink.GoObject)
			If link Is Nothing Then

				' create the new link
				link = CreateNetworkLink()

				' Save the GraphObject w/n the GoLayoutTreeLink because
				' the real graph link information is stored in the GraphObject
				link.GoObject = ilink.GoObject

				' insure that nodes exist for the connected ports,
				' and remember the nodes w/n the new link
				If (ilink.FromNode IsNot Nothing) Then
					' Only ends whose GoObject is a GoGroup get a network node. Any other end
					' stays Nothing, and DeleteUselessLinks removes the link later.
					Dim fromgroup As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
					If fromgroup IsNot Nothing Then
						Dim fromnode As GoLayoutTreeNode = AddNode(fromgroup)
						link.FromNode = fromnode
					End If
				End If
				If (ilink.ToNode IsNot Nothing) Then
					Dim togroup As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
					If togroup IsNot Nothing Then
						Dim tonode As GoLayoutTreeNode = AddNode(togroup)
						link.ToNode = tonode
					End If
				End If

				' this will add a lot of stuff, including the link itself,
				' into the collection
				AddLink(link)
				Return link
			Else  'Then if already found we need to correct nodes
				If (ilink.FromNode IsNot Nothing) Then
					Dim fromgroup As GoGroup = TryCast(ilink.FromNode.GoObject, GoGroup)
					If fromgroup IsNot Nothing Then
						Dim fromnode As GoLayoutTreeNode = AddNode(fromgroup)
						link.FromNode = fromnode
					End If
				Else
					link.FromNode = Nothing
				End If
				If (ilink.ToNode IsNot Nothing) Then
					Dim togroup As GoGroup = TryCast(ilink.ToNode.GoObject, GoGroup)
					If togroup IsNot Nothing Then
						Dim tonode As GoLayoutTreeNode = AddNode(togroup)
						link.ToNode = tonode
					End If
				Else
					link.ToNode = Nothing
				End If
			End If
			Return link
		End Function

		Private Function IGoLayoutNetwork_AddLink(ByVal link As IGoLink) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.AddLink
			Return AddLink(link)
		End Function

		''' <summary>
		''' @exclude Remove a link from the network.
		'''</summary>
		Friend Sub RemoveLink(ByVal link As GoLayoutTreeLink)
			If link IsNot Nothing Then
				Dim i As Integer = myNetworkLinks.IndexOf(link) 'Remove the link from the collection 
				If i <> -1 Then
					myNetworkLinks.RemoveAt(i)

					' maybe remove link from map
					Dim obj As GoObject = link.GoObject
					' The map entry is removed only when it points at this very link, so another
					' link mapped to the same object keeps its entry.
					If (Not obj Is Nothing AndAlso CObj(FindLink(obj)) Is link) Then
						myMapGoObjToLink.Remove(obj)
					End If
					' Node lists are not touched here. TraverseSubnet relies on this to move a
					' link to another network with its ends intact.
					link.Network = Nothing
				End If
			End If
		End Sub

		''' <summary>
		''' Delete the tree link for a GoObject from the network.
		''' This removes the tree link from the network
		''' but does not change the GoObject in any way.
		'''</summary>
		Public Sub DeleteLink(ByVal ilink As IGoLink)
			If ilink Is Nothing Then
				Return
			End If
			Dim link As GoLayoutTreeLink = FindLink(ilink.GoObject)
			If link IsNot Nothing Then
				DeleteLink(link)
			End If
		End Sub

		''' <summary>
		''' Delete links pointing to/from null nodes in tree network
		''' </summary>
		Friend Sub DeleteUselessLinks()
			Dim clinks As New LinkArrayList
			' Links are collected first because DeleteLink removes from the list this enumerator
			' reads, which would shift items past it.
			Dim lss As LinkEnumerator = Links
			While lss.MoveNext()
				Dim s As GoLayoutTreeLink = lss.Current
				If s.FromNode Is Nothing OrElse s.ToNode Is Nothing Then
					clinks.Add(s)
				End If
			End While
			Dim n As Integer = clinks.Count
			Dim i As Integer = 0
			While i < n
				DeleteLink(clinks(i))
				i = i + 1
			End While
		End Sub


		''' <summary>
		''' @exclude Delete a tree link from its bound network and from its nodes
		'''</summary>
		Public Sub DeleteLink(ByVal link As GoLayoutTreeLink)
			If link IsNot Nothing Then

				' tells the nodes that this link is no longer connected
				' between them -- not necessary but to be consistent
				Dim fromnode As GoLayoutTreeNode = link.ToNode
				If fromnode IsNot Nothing Then
					fromnode.DeleteSourceLink(link)
				End If
				Dim tonode As GoLayoutTreeNode = link.FromNode
				If tonode IsNot Nothing Then
					tonode.DeleteDestinationLink(link)
				End If

				' remove this link from the network
				RemoveLink(link)
			End If
		End Sub

		''' <summary>
		''' Return the tree node for the user's GoObject in the network.
		'''</summary>
		Public Function FindNode(ByVal obj As GoObject) As GoLayoutTreeNode
			If obj Is Nothing Then
				Return Nothing
			End If
			Return TryCast(myMapGoObjToNode(obj), GoLayoutTreeNode)
		End Function

		Private Function IGoLayoutNetwork_FindNode(ByVal node As GoObject) As IGoLayoutNetworkNode Implements IGoLayoutNetwork.FindNode
			Return FindNode(node)
		End Function

		''' <summary>
		''' Return the tree link for the user's GoObject in the network.
		'''</summary>
		Public Function FindLink(ByVal obj As GoObject) As GoLayoutTreeLink
			If obj Is Nothing Then
				Return Nothing
			End If
			Return TryCast(myMapGoObjToLink(obj), GoLayoutTreeLink)
		End Function

		Private Function IGoLayoutNetwork_FindLink(ByVal obj As GoObject) As IGoLayoutNetworkLink Implements IGoLayoutNetwork.FindLink
			Return FindLink(obj)
		End Function

		''' <summary>
		''' Add the GoObjects of all nodes and links of the network to a collection
		''' and return it; a new selection is used when none is given.
		'''</summary>
		Public Function GetNodesAndLinks(ByVal coll As IGoCollection) As IGoCollection
			If coll Is Nothing Then
				coll = New GoSelection(Nothing)
			End If
			Dim ns As NodeEnumerator = Nodes
			While ns.MoveNext()
				Dim node As GoLayoutTreeNode = ns.Current
				' The Contains check keeps each GoObject once in the collection.
				If node.GoObject IsNot Nothing AndAlso Not coll.Contains(node.GoObject) Then
					coll.Add(node.GoObject)
				End If
			End While
			Dim ls As LinkEnumerator = Links
			While ls.MoveNext()
				Dim link As GoLayoutTreeLink = ls.Current
				If link.GoObject IsNot Nothing AndAlso Not coll.Contains(link.GoObject) Then
					coll.Add(link.GoObject)
				End If
			End While
			Return coll
		End Function

		''' <summary>
		''' Empty the collections of nodes and links, map tree nodes to GoObjects,
		''' and map tree links to GoObjects.
		'''</summary>
		Public Sub RemoveAllNodesAndLinks()
			' Fresh collections replace the old ones. Nodes and links already handed out keep
			' their Network reference and their own link lists.
			myNetworkNodes = New NodeArrayList()
			myNetworkLinks = New LinkArrayList()
			myMapGoObjToNode = New Hashtable()
			myMapGoObjToLink = New Hashtable()
		End Sub

		''' <summary>
		''' @exclude Delete phony nodes from the graph
		'''</summary>
		Public Sub DeleteArtificialNodes()
			' grow only as needed
			Dim toberemoved As New NodeArrayList()

			' must first collect all of the nodes to remove
			' otherwise the enumerator will be messed up
			Dim ns As NodeEnumerator = Nodes
			While ns.MoveNext()
				Dim node As GoLayoutTreeNode = ns.Current
				If (node.GoObject Is Nothing) Then
					toberemoved.Add(node)
				End If
			End While
			' now remove each of the collected nodes
			For Each node As GoLayoutTreeNode In toberemoved
				' DeleteNode also deletes every link of the node, so the link pass below meets
				' fewer links.
				DeleteNode(node)
			Next node

			Dim toberemoved2 As New LinkArrayList
			Dim ls As LinkEnumerator = Links
			While (ls.MoveNext())
				Dim link As GoLayoutTreeLink = ls.Current
				If link.GoObject Is Nothing Then
					toberemoved2.Add(link)
				End If
			End While
			For Each link As GoLayoutTreeLink In toberemoved2
				DeleteLink(link)
			Next link
		End Sub

		''' <summary>
		''' @exclude Delete self-links from graph
		'''</summary>
		Public Sub DeleteSelfLinks()
			Dim toberemoved As LinkArrayList = New LinkArrayList()
			Dim ls As LinkEnumerator = Links
			While ls.MoveNext()
				Dim link As GoLayoutTreeLink = ls.Current
				' A link with both ends Nothing also matches here, since Nothing Is Nothing.
				If (link.FromNode Is link.ToNode) Then
					toberemoved.Add(link)
				End If
			End While
			Dim i As Integer = 0
			Dim n As Integer = toberemoved.Count
			While (i < n)
				DeleteLink(toberemoved.Item(i)) ' remove each of the collected links
				i = i + 1
			End While
		End Sub

		''' <summary>Reverse the direction of an existing link in the network.
		'''</summary>
		Public Sub ReverseLink(ByVal link As GoLayoutTreeLink)
			If link Is Nothing Then
				Return
			End If
			Dim fromnode As GoLayoutTreeNode = link.FromNode
			Dim tonode As GoLayoutTreeNode = link.ToNode

			' A link with a missing end is left as it is.
			If fromnode Is Nothing OrElse tonode Is Nothing Then
				Return
			End If
			' The link leaves both node lists before link.ReverseLink runs and is then re-added
			' with the roles swapped. The old FromNode now holds it as a source link and the old
			' ToNode as a destination link.
			fromnode.DeleteDestinationLink(link)
			tonode.DeleteSourceLink(link)
			link.ReverseLink()
			fromnode.AddSourceLink(link)
			tonode.AddDestinationLink(link)
		End Sub

		Protected ReadOnly Property GoObjToNodeMap() As Hashtable
			Get
				Return myMapGoObjToNode
			End Get
		End Property
		Protected ReadOnly Property GoObjToLinkMap() As Hashtable
			Get
				Return myMapGoObjToLink
			End Get
		End Property

#End Region

#Region "Array Lists for Nodes and Links"
		Public Structure LinkEnumerator
			Implements IEnumerable, IEnumerator

			Friend Sub New(ByVal a As LinkArrayList)
				myArray = a
				myIndex = -1
				Reset()
			End Sub


			Private Function System_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
				' Enumerators are value types. GetEnumerator returns a reset copy, so For Each
				' starts at the first item without moving this enumerator.
				Dim e As LinkEnumerator = Me
				e.Reset()
				Return e
			End Function


			Private ReadOnly Property System_IEnumerator_Current() As Object Implements IEnumerator.Current
				Get
					Return GetCurrent()
				End Get
			End Property

			Public Function GetEnumerator() As LinkEnumerator
				Dim e As LinkEnumerator = Me
				e.Reset()
				Return e
			End Function

			Public ReadOnly Property [Current]() As GoLayoutTreeLink
				Get
					Return GetCurrent()
				End Get
			End Property

			Private Function GetCurrent() As GoLayoutTreeLink
				' Current throws before the first MoveNext and after MoveNext has returned False.
				If myIndex < 0 OrElse myIndex >= myArray.Count Then Throw New InvalidOperationException("GoLayoutTreeLink.Enumerator" & " is not at a valid position for the ArrayList")
				Return myArray(myIndex)
			End Function

			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				' There is no change check against the list, so removals during enumeration shift
				' later items past the cursor.
				If myIndex + 1 < myArray.Count Then
					myIndex = myIndex + 1
					Return True
				Else
					Return False
				End If
			End Function

			Public Sub Reset() Implements IEnumerator.Reset
				myIndex = -1
			End Sub

			Private myArray As LinkArrayList
			Private myIndex As Integer
		End Structure


		<Serializable()> Friend Class LinkArrayList
			Implements IEnumerable

			Public Function Add(ByVal x As GoLayoutTreeLink) As Integer
				Dim i As Integer = myDataCount
				myDataCount = myDataCount + 1
				If myData Is Nothing Then
					' The first Add allocates 10 slots, indices 0 to 9.
					ReDim myData(9)
				End If
				' The array grows to twice the new count: the 11th Add gives a 22-slot array.
				If myDataCount > myData.Length Then
					Dim newdata As GoLayoutTreeLink() = New GoLayoutTreeLink(myDataCount * 2 - 1) {}
					Array.Copy(myData, 0, newdata, 0, myData.Length)
					myData = newdata
				End If
				myData(i) = x
				Return i
			End Function

			Public Function Contains(ByVal x As GoLayoutTreeLink) As Boolean
				If myData IsNot Nothing Then
					Dim i As Integer = 0
					' The scan covers the whole backing array, including cleared slots beyond
					' Count.
					While i < myData.Length
						If CObj(myData(i)) Is x Then
							Return True
						End If
						i = i + 1
					End While
				End If
				Return False
			End Function

			Public Sub RemoveAt(ByVal i As Integer)
				If i >= 0 AndAlso i < myDataCount AndAlso myData IsNot Nothing Then
					If myDataCount > (i + 1) Then
						' The tail shifts left over slot i. With a count of 5, removing index 1
						' copies 3 items starting at index 2. The freed last slot is then cleared
						' so it holds no reference.
						Array.Copy(myData, i + 1, myData, i, myDataCount - i - 1)
					End If
					myDataCount = myDataCount - 1
					myData(myDataCount) = Nothing
				End If
			End Sub

			Public Function IndexOf(ByVal x As GoLayoutTreeLink) As Integer
				If myData Is Nothing Then
					Return -1
				End If
				Dim i As Integer = 0
				While i < myData.Length
					If (CObj(myData(i)) Is x) Then
						Return i
					End If
					i += 1
				End While
				Return -1
			End Function

			Public Function ToArray() As GoLayoutTreeLink()
				' With a count of 0 the upper bound is -1, which gives an empty array.
				Dim result As GoLayoutTreeLink() = New GoLayoutTreeLink(myDataCount - 1) {}
				If (myData IsNot Nothing) Then
					Array.Copy(myData, 0, result, 0, myDataCount)
				End If
				Return result
			End Function

			Public ReadOnly Property Count() As Integer
				Get
					Return myDataCount
				End Get
			End Property

			Default Public Property Item(ByVal i As Integer) As GoLayoutTreeLink
				Get
					Return myData(i)
				End Get
				Set(ByVal value As GoLayoutTreeLink)
					myData(i) = value
				End Set
			End Property

			Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
				Return New LinkEnumerator(Me)
			End Function

			Private myData As GoLayoutTreeLink()
			Private myDataCount As Integer
		End Class


		Public Structure NodeEnumerator
			Implements IEnumerable, IEnumerator

			Friend Sub New(ByVal a As NodeArrayList)
				myArray = a
				myIndex = -1
				Reset()
			End Sub

			Private Function System_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
				Dim e As NodeEnumerator = Me
				e.Reset()
				Return e
			End Function

			Public Function GetEnumerator() As NodeEnumerator
				Dim e As NodeEnumerator = Me
				e.Reset()
				Return e
			End Function

			Private ReadOnly Property System_IEnumerator_Current() As Object Implements IEnumerator.Current
				Get
					Return GetCurrent()
				End Get
			End Property

			Public ReadOnly Property [Current]() As GoLayoutTreeNode
				Get
					Return GetCurrent()
				End Get
			End Property

			Private Function GetCurrent() As GoLayoutTreeNode
				' Current throws before the first MoveNext and after MoveNext has returned False.
				If myIndex < 0 OrElse myIndex >= myArray.Count Then Throw New InvalidOperationException("GoLayoutTreeNode.Enumerator" & " is not at a valid position for the ArrayList")
				Return myArray(myIndex)
			End Function

			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				If myIndex + 1 < myArray.Count Then
					myIndex = myIndex + 1
					Return True
				Else
					Return False
				End If
			End Function

			Public Sub Reset() Implements IEnumerator.Reset
				myIndex = -1
			End Sub

			Private myArray As NodeArrayList
			Private myIndex As Integer
		End Structure

		<Serializable()> Friend Class NodeArrayList
			Implements IEnumerable

			Public Function Add(ByVal x As GoLayoutTreeNode) As Integer
				Dim i As Integer = myDataCount
				myDataCount = myDataCount + 1
				If myData Is Nothing Then
					ReDim myData(9)
				End If
				' The array grows to twice the new count, after the 10 slots allocated on the
				' first Add.
				If myDataCount > myData.Length Then
					Dim newdata As GoLayoutTreeNode() = New GoLayoutTreeNode(myDataCount * 2 - 1) {}
					Array.Copy(myData, 0, newdata, 0, myData.Length)
					myData = newdata
				End If
				myData(i) = x
				Return i
			End Function

			Public Function Contains(ByVal x As GoLayoutTreeNode) As Boolean
				If myData IsNot Nothing Then
					Dim i As Integer = 0
					While i < myData.Length
						If (CObj(myData(i)) Is x) Then
							Return True
						End If
						i = i + 1
					End While
				End If
				Return False
			End Function

			Public Sub RemoveAt(ByVal i As Integer)
				If i < 0 OrElse i >= myDataCount OrElse myData Is Nothing Then
					Return
				End If
				If myDataCount > i + 1 Then
					' The tail shifts left over slot i, and the freed last slot is cleared below.
					Array.Copy(myData, i + 1, myData, i, myDataCount - i - 1)
				End If
				myDataCount = myDataCount - 1
				myData(myDataCount) = Nothing
			End Sub

			Public Function IndexOf(ByVal x As GoLayoutTreeNode) As Integer
				If myData Is Nothing Then
					Return -1
				End If
				Dim i As Integer = 0
				While i < myData.Length
					If (CObj(myData(i)) Is x) Then
						Return i
					End If
					i = i + 1
				End While
				Return -1
			End Function

			Public Function ToArray() As GoLayoutTreeNode()
				Dim result As GoLayoutTreeNode() = New GoLayoutTreeNode(myDataCount - 1) {}
				If Not myData Is Nothing Then
					Array.Copy(myData, 0, result, 0, myDataCount)
				End If
				Return result
			End Function

			Public ReadOnly Property Count() As Integer
				Get
					Return myDataCount
				End Get
			End Property

			Default Public Property Item(ByVal i As Integer) As GoLayoutTreeNode
				Get
					Return myData(i)
				End Get
				Set(ByVal value As GoLayoutTreeNode)
					myData(i) = value
				End Set
			End Property

			Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
				Return New NodeEnumerator(Me)
			End Function

			Private myData As GoLayoutTreeNode()
			Private myDataCount As Integer
		End Class

#End Region

		' data


		Private myLayout As GoLayoutTree
		Private myNetworkNodes As NodeArrayList
		Private myNetworkLinks As LinkArrayList
		Private myMapGoObjToNode As Hashtable    'Maps from GoObject to GoLayoutTreeNode -- stores every node added to the network
		''' <summary>
		''' This map keeps the first link added for each GoObject, as AddLink sets it only when none
		''' is mapped.
		''' </summary>
		Private myMapGoObjToLink As Hashtable    'Maps from GoObject to GoLayoutTreeLink
	End Class
End Namespace
