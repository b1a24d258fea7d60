Imports System.ComponentModel

Namespace Web.UI
    ''' <summary>
    ''' Base of the typed node collections. Add and Insert make the node a child of the
    ''' collection's parent node and a part of its navigator (either may be Nothing).
    ''' </summary>
    <ToolboxItem(False)> _
    Public MustInherit Class NavigationNodeCollection
        Implements IList

        ''' <summary>
        ''' Backing list for the collection. The typed subclasses read it directly for their
        ''' indexers.
        ''' </summary>
        Protected NodeList As New ArrayList
        Private _navigator As BaseNavigator
        Private _parent As NavigationNode

        ''' <summary>
        ''' Either argument may be Nothing. Root collections pass their control and no parent; child
        ''' collections pass no control and their parent.
        ''' </summary>
        Public Sub New(ByVal oNavigator As BaseNavigator, ByVal oParent As NavigationNode)
            _navigator = oNavigator
            _parent = oParent
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As NavigationNode
            Get
                Return CType(NodeList(index), NavigationNode)
            End Get
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return NodeList(index)
            End Get
            Set(ByVal Value As Object)
                ' Replaces the slot without calling Adopt, so the new node keeps whatever
                ' ParentNode and Navigator it already had. A value that is not a node throws
                ' InvalidCastException.
                NodeList(index) = CType(Value, NavigationNode)
            End Set
        End Property

        ''' <summary>
        ''' Sets both links every time, so a node taken from another collection now points at this
        ''' collection's parent and navigator. Passing Nothing throws NullReferenceException here,
        ''' before anything is added.
        ''' </summary>
        Private Sub Adopt(ByVal node As NavigationNode)
            node.ParentNode = _parent
            node.Navigator = _navigator
        End Sub

        Public Function Add(ByVal node As NavigationNode) As Integer
            Adopt(node)
            ' There is no duplicate check, so adding the same node twice stores it twice. The
            ' returned index comes from ArrayList.Add.
            Return NodeList.Add(node)
        End Function

        Public Function Contains(ByVal node As NavigationNode) As Boolean
            Return NodeList.Contains(node)
        End Function

        Public Function IndexOf(ByVal node As NavigationNode) As Integer
            Return NodeList.IndexOf(node)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal node As NavigationNode)
            Adopt(node)
            NodeList.Insert(index, node)
        End Sub

        ''' <summary>
        ''' Removes only the first occurrence and leaves the node's ParentNode and Navigator as they
        ''' were. A node that is not in the list is ignored.
        ''' </summary>
        Public Sub Remove(ByVal node As NavigationNode)
            NodeList.Remove(node)
        End Sub

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            ' Goes through the typed Add, so callers using IList also get adoption. A value that
            ' is not a NavigationNode throws InvalidCastException.
            Return Add(CType(value, NavigationNode))
        End Function

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return NodeList.Contains(value)
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return NodeList.IndexOf(value)
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Insert(index, CType(value, NavigationNode))
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            NodeList.Remove(value)
        End Sub

        ''' <summary>
        ''' Empties the list without touching the removed nodes' ParentNode or Navigator links.
        ''' </summary>
        Public Sub Clear() Implements IList.Clear
            NodeList.Clear()
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            NodeList.RemoveAt(index)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return NodeList.Count
            End Get
        End Property

        Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            NodeList.CopyTo(array, index)
        End Sub

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return NodeList.SyncRoot
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                ' The collection is not synchronized. Code that shares one collection across
                ' threads has to lock SyncRoot, which is the ArrayList's own.
                Return False
            End Get
        End Property

        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The ArrayList enumerator throws InvalidOperationException if the collection changes
            ' during a For Each.
            Return NodeList.GetEnumerator()
        End Function
    End Class
End Namespace
