Imports System.Collections
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Xml.XPath
Imports System.Xml

Imports Microsoft.VisualBasic

Namespace Web.UI.XGrid.Foundation
''' <summary>
''' IList view over the child nodes of XmlNode. objectList holds one slot per child, at the same
''' index, filled with a serializer on first access and Nothing before that.
''' </summary>
Public MustInherit Class CollectionSerializer
	Inherits Serializer
	Implements System.Collections.IList

#Region " IList Interface Implementation "

	''' <summary>
	''' Slot i corresponds to XmlNode.ChildNodes(i). Add, Insert and RemoveAt change both together
	''' to keep them aligned.
	''' </summary>
	Protected objectList As New ArrayList

#End Region


#Region " Properties "
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
		Get
			' Counts XML children, not filled slots, so children that were never accessed are
			' included.
			Return XmlNode.ChildNodes.Count
		End Get
	End Property

	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
		Get
			Return objectList.IsFixedSize
		End Get
	End Property

	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
		Get
			Return objectList.IsReadOnly
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			Return objectList.IsSynchronized
		End Get
	End Property

	Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
		Get
			Return objectList.SyncRoot
		End Get
	End Property

	' interface takes care of passing index as it knows about itself
	Private Property IListItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
		Get
			Return getItem(index)
		End Get
		Set(ByVal value As Object)
			setItem(index, value)
		End Set
	End Property

#End Region

	Protected Sub New(ByVal Factory As ISerializerFactory, ByVal Profile As SerializerProfile)
		MyBase.New(Factory, Profile)
	End Sub
	''' <summary>
	''' Called after the base sets the node, so the cache gets one empty slot per existing child.
	''' </summary>
	Friend Sub New(ByVal Node As XmlNode, ByVal Factory As ISerializerFactory)
		MyBase.New(Node, Factory)
		UpdateCapacity()
	End Sub
	Protected Sub New(ByVal Node As XmlNode, ByVal Factory As ISerializerFactory, ByVal Id As String)
		MyBase.New(Node, Factory, Id)
		UpdateCapacity()
	End Sub
	Friend Sub New(ByVal ParentInterface As Serializer, ByVal Profile As SerializerProfile, ByVal Id As String, ByVal Factory As ISerializerFactory)
		MyBase.New(ParentInterface, Profile, Id, Factory)
		UpdateCapacity()
	End Sub

	''' <summary>
	''' Adds an object to the end of the System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <returns>The System.Collections.ArrayList index at which the value has been added.</returns>
	''' <param name="value">The System.Object to be added to the end of the System.Collections.ArrayList. The value can be  null.</param>
	''' <filterpriority>1</filterpriority>
	Public Overridable Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
		' ImportNode deep-copies the node into this document, and the child is rebound to the
		' appended copy. Later edits to the old node do not reach this collection.
		Dim childSerializer As Serializer = CType(value, Serializer)

		' Append incoming child to end of my child nodes
		childSerializer.XmlNode = XmlNode.AppendChild(XmlNode.OwnerDocument.ImportNode(childSerializer.XmlNode, True))
		childSerializer.Factory = Factory

		' The slots already match the existing children, so the new slot index equals the new
		' node's position.
		Dim ndx As Integer = objectList.Add(childSerializer)

		reattachChildren()
		Return ndx
	End Function

	''' <summary>
	''' Removes all objects from the System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <filterpriority>1</filterpriority>
	Public Sub Clear() Implements System.Collections.IList.Clear
		' Only the child nodes are removed; this node's attributes are kept.
		Do While XmlNode.HasChildNodes
			XmlNode.RemoveChild(XmlNode.FirstChild)
		Loop
		objectList.Clear()
	End Sub

	''' <summary>
	''' Determines whether the System.Collections.ArrayList contains a specific value.
	''' 
	''' </summary>
	''' <returns>true if the System.Object is found in the System.Collections.ArrayList; otherwise, false.</returns>
	''' <param name="value">The System.Object to locate in the System.Collections.ArrayList. The value can be null.</param>
	''' <filterpriority>1</filterpriority>
	Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
		' Compares only against cached serializers. A child never fetched through getItem sits in
		' its slot as Nothing.
		Return objectList.Contains(value)
	End Function

	''' <summary>
	''' Copies the elements of the System.Collections.ArrayList to an System.Array, starting at a particular System.Array index.
	''' 
	''' </summary>
	''' <param name="array">The one-dimensional System.Array that is the destination of the elements copied from System.Collections.ArrayList.The System.Array must have zero-based indexing.</param>
	''' <param name="index">The zero-based index in array at which copying begins.</param>
	''' <filterpriority>1</filterpriority>
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
	End Sub

	''' <summary>
	''' Deserializes the xml into the current instance data object.
	''' 
	''' </summary>
	''' <remarks>
	''' The root node passed in this method will be used as a reference point for determining the bound data of the associated ListControl.
	''' </remarks>
	Public Overrides Sub DeserializeFromXml(ByVal xml As String)
		' The XML has been replaced, so the cache is rebuilt and earlier serializers are dropped.
		MyBase.DeserializeFromXml(xml)
		UpdateCapacity()
	End Sub

	''' <summary>
	''' Returns an enumerator that can be used to iterate through the System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <returns>An System.Collections.IEnumerator for the entire System.Collections.ArrayList.</returns>
	''' <filterpriority>1</filterpriority>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New SerializerEnumerator(Me, "*")
	End Function

	''' <summary>
	''' The serializer is created from the node's name on first access and cached, so later calls
	''' return the same instance.
	''' </summary>
	Friend Function getItem(ByVal index As Integer) As Object
		If index >= objectList.Count OrElse objectList.Item(index) Is Nothing Then
			Dim node As XmlNode = XmlNode.ChildNodes(index)
			Dim childSerializer As Serializer
			childSerializer = CreateSerializer(node, node.Name)
			objectList.Item(index) = childSerializer

		End If
		Return CType(objectList.Item(index), Serializer)
	End Function

	''' <summary>
	''' ArrayList's Item setter needs index &lt; Count, so slots are padded with Nothing up to
	''' Capacity.
	''' </summary>
	Private Sub GrowList(ByVal Capacity As Integer)
		objectList.Capacity = Capacity

		For ndx As Integer = objectList.Count To Capacity - 1
			objectList.Add(Nothing)
		Next
	End Sub

	''' <summary>
	''' Searches for the specified System.Object and returns the zero-based index of the first occurrence within the entire System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <returns>The zero-based index of the first occurrence of value within the entire System.Collections.ArrayList, if found; otherwise, -1.</returns>
	''' <param name="value">The System.Object to locate in the System.Collections.ArrayList. The value can be  null.</param>
	''' <filterpriority>1</filterpriority>
	Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
		Return objectList.IndexOf(value)
	End Function

	''' <summary>
	''' Inserts an element into the System.Collections.ArrayList at the specified index.
	''' 
	''' </summary>
	''' <param name="index">The zero-based index at which value should be inserted.</param><param name="value">The System.Object to insert into the System.Collections.ArrayList. The value can be  null.</param><exception cref="T:System.ArgumentOutOfRangeException">index is less than zero.-or-index is greater than System.Collections.ArrayList.Count.</exception><filterpriority>1</filterpriority>
	Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
		' When index equals the child count, ChildNodes(index) is Nothing and InsertBefore appends
		' at the end.
		Dim childSerializer As Serializer = CType(value, Serializer)

		' Insert incoming child before item currently at index
		childSerializer.XmlNode = XmlNode.InsertBefore(XmlNode.OwnerDocument.ImportNode(childSerializer.XmlNode, True), _xmlNode.ChildNodes(index))

		objectList.Insert(index, value)

		reattachChildren()
	End Sub

	''' <summary>
	''' Points each cached child at the node in this node's list that has the same position its
	''' current node has among its parent's children, then repeats this for that child's own
	''' children.
	''' </summary>
	Friend Overrides Sub reattachChildren()
		Dim nodeList As XmlNodeList = XmlNode.ChildNodes

		For Each child As Object In objectList
			If Not child Is Nothing Then
			Dim currentChild As Serializer = CType(child, Serializer)

			Dim currentNode As XmlNode = currentChild.XmlNode
			Dim currentNodeList As XmlNodeList = currentNode.ParentNode.ChildNodes
			Dim ndx As Integer = 0
			For Each node As XmlNode In currentNodeList
				' XmlNode does not override Equals, so this is a reference comparison.
				If node.Equals(currentNode) Then
					currentChild.XmlNode = nodeList(ndx)
				End If
				ndx += 1
			Next
			currentChild.reattachChildren()
			End If
		Next
	End Sub

	''' <summary>
	''' Removes the first occurrence of a specific object from the System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <param name="value">The System.Object to remove from the System.Collections.ArrayList. The value can be  null.</param><exception cref="T:System.NotSupportedException">The System.Collections.ArrayList is read-only.-or- The System.Collections.ArrayList has a fixed size.</exception><filterpriority>1</filterpriority>
	Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
		' A value not in the list gives -1, and RemoveAt(-1) throws ArgumentOutOfRangeException.
		RemoveAt(objectList.IndexOf(value))
	End Sub

	''' <summary>
	''' Removes the element at the specified index of the System.Collections.ArrayList.
	''' 
	''' </summary>
	''' <param name="index">The zero-based index of the element to remove.</param><exception cref="T:System.NotSupportedException">The System.Collections.ArrayList is read-only.-or- The System.Collections.ArrayList has a fixed size.</exception><exception cref="T:System.ArgumentOutOfRangeException">index is less than zero.-or-index is equal to or greater than System.Collections.ArrayList.Count.</exception><filterpriority>1</filterpriority>
	Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
		' The XML node is removed before the slot, so positions and slots shift together.
		Dim childSerializer As Serializer = CType(getItem(index), Serializer)
		childSerializer.XmlNode.ParentNode.RemoveChild(childSerializer.XmlNode)

		objectList.RemoveAt(index)
	End Sub

	''' <summary>
	''' Stores value in the slot and rebinds it to a copy of its node owned by this document.
	''' </summary>
	Friend Sub setItem(ByVal index As Integer, ByVal value As Object)
		objectList.Item(index) = value

		Dim childSerializer As Serializer = CType(value, Serializer)
		Dim newNode As XmlNode = XmlNode.OwnerDocument.ImportNode(childSerializer.XmlNode, True)
		XmlNode.ReplaceChild(newNode, XmlNode.ChildNodes(index))
		childSerializer.XmlNode = newNode
	End Sub

	''' <summary>
	''' A fresh list sized to the child count, e.g. 3 children gives [Nothing, Nothing, Nothing].
	''' Previously cached serializers are discarded.
	''' </summary>
	Friend Sub UpdateCapacity()
		objectList = New ArrayList(XmlNode.ChildNodes.Count)
		GrowList(objectList.Capacity)
	End Sub

End Class
End Namespace
