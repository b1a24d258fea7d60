Namespace GoWeb
''' <summary>
''' Base of the menu tree. Each menu owns a MenuItemCollection built with itself as owner, and
''' myParent points from a child back to the menu that holds it.
''' </summary>
<Serializable()> _
Public MustInherit Class GoMenu
    #Region "Private Members"
    Private myMenuItems As New MenuItemCollection(Me)
    Friend myParent As GoMenu
    #End Region

    #Region "Instance Methods"
    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Walks myParent upward until it reaches a GoContextMenu. The walk starts at the parent, so
    ''' this menu must hang, directly or through ancestors, under a GoContextMenu. If the chain
    ''' reaches Nothing first, root.myParent throws NullReferenceException.
    ''' </summary>
    Public Function GetContextMenu() As GoContextMenu
        Dim root As GoMenu = Me.myParent
        While Not TypeOf root Is GoContextMenu
            root = root.myParent
        End While
        Return CType(root, GoContextMenu)
    End Function
    #End Region

    #Region "Properties"
    Public ReadOnly Property IsParent() As Boolean
        Get
            ' True as soon as at least one child item is present.
            Return MenuItems.Count > 0
        End Get
    End Property

    Public ReadOnly Property MenuItems() As MenuItemCollection
        Get
            Return myMenuItems
        End Get
    End Property
    #End Region

#Region "Nested Types"

''' <summary>
''' List of menu items that keeps each item's myParent set to the owning GoMenu. Add, AddRange,
''' Insert and the Item setter attach; Remove, RemoveAt and replacement through Item detach.
''' </summary>
<Serializable()> _
Public Class MenuItemCollection
    Implements System.Collections.ICollection, System.Collections.IEnumerable, System.Collections.IList

#Region "Private Members"
    Private myOwner As GoMenu

    Private myList As New ArrayList
#End Region

#Region "Interfaces"

#Region "ICollection Members"
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return myList.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return myList.IsSynchronized
        End Get
    End Property

    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        myList.CopyTo(array, index)
    End Sub

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return myList.SyncRoot
        End Get
    End Property
#End Region

#Region "IEnumerable Members"
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return myList.GetEnumerator
    End Function
#End Region

#Region "IList Members"
    ' Check if value is of type MenuItem and add to collection.
    ' Only types of MenuItem can be added.
    Public Function Add(ByVal value As Object) As Integer _
       Implements IList.Add
        ' Nothing is ignored and -1 is returned instead of an index.
        If value Is Nothing Then Return -1 ' Nothing to add
        ' A value that is not a MenuItem throws InvalidCastException here, before the list
        ' changes.
        Dim item As MenuItem = CType(value, MenuItem)      ' Convert incoming value to specific type.
        item.myParent = Me.myOwner              ' Set the sub menu item's owner.
        Return myList.Add(value)                 ' Correct type so add it to the collection
    End Function

    ''' <summary>
    ''' Nothing entries are skipped; a Nothing array throws on the loop.
    ''' </summary>
    Public Shadows Sub AddRange(ByVal items() As MenuItem)
        ' This code is a shortcut to the using the Add function.
        For Each item As MenuItem In items
            If Not (item Is Nothing) Then
                item.myParent = Me.myOwner
                myList.Add(item)
            End If
        Next
    End Sub

    Public Sub Clear() Implements IList.Clear
        For Each item As MenuItem In myList
            If Not item Is Nothing Then item.myParent = Nothing
        Next
        myList.Clear()
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean _
       Implements IList.Contains
        Return myList.Contains(value)
    End Function

    ''' <summary>
    ''' Compares item by item in list order, so the same items in a different order are unequal.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As MenuItemCollection = TryCast(obj, MenuItemCollection)
        If other Is Nothing Then Return False
        If (Me.myList.Count <> other.Count) Then Return False
        For i As Integer = 0 To Me.myList.Count - 1 Step 1
            If Not Me.myList.Item(i).Equals(other.myList.Item(i)) Then Return False
        Next i
        Return True
    End Function

    ''' <summary>
    ''' XOR makes the hash independent of order. Duplicates cancel out: two items hashing to 5
    ''' contribute 5 Xor 5 = 0.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim h As Integer = 0
        For Each item As MenuItem In myList
            h = h Xor item.GetHashCode
        Next
        Return h
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer _
       Implements IList.IndexOf
        Return myList.IndexOf(value)
    End Function

    ' Check if value is of type MenuItem and insert into collection.
    ' Only types of MenuItem can be inserted.
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) _
       Implements IList.Insert
        ' Nothing is skipped without error, and the list is unchanged.
        If value Is Nothing Then Exit Sub ' Nothing to insert
        Dim item As MenuItem = CType(value, MenuItem) ' Convert incoming value to specific type.
        item.myParent = Me.myOwner                    ' Set the sub menu item's owner.
        myList.Insert(index, value)               ' Correct type so add it to the collection
    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean _
       Implements IList.IsFixedSize
        Get
            Return myList.IsFixedSize
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean _
       Implements IList.IsReadOnly
        Get
            Return myList.IsReadOnly
        End Get
    End Property

    ' The sub-menu item's parent must be set to null before the sub-menu item is removed.
    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        If value Is Nothing Then Return ' Nothing to remove
        Dim item As MenuItem = CType(value, MenuItem)
        item.myParent = Nothing
        myList.Remove(value)
    End Sub

    ' The sub-menu item's parent must be set to null before the sub-menu item is removed.
    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        ' Reading through Item first means an out-of-range index throws before any parent is
        ' cleared.
        Dim item As MenuItem = Me.Item(index)
        item.myParent = Nothing
        myList.RemoveAt(index)
    End Sub

    ' Set the new member to the collection, setting the old sub menu item's owner to null.
    Public Default Shadows Property Item(ByVal index As Integer) As MenuItem
        Get
            Return CType(myList.Item(index), MenuItem)
        End Get

        Set(ByVal Value As MenuItem)
            ' The old item is detached before the new one is stored. Unlike Add, Nothing may be
            ' stored here.
            Dim current As MenuItem = CType(myList.Item(index), MenuItem) ' The current menu item.
            If Not current Is Nothing Then current.myParent = Nothing  ' Set the current menu item's owner to Nothing.
            myList.Item(index) = Value                            ' Add the new menu item to the collection.
            If Not Value Is Nothing Then Value.myParent = Me.myOwner ' Set the new sub menu item's owner.
        End Set
    End Property

    ''' <summary>
    ''' Untyped IList access goes through the typed Item, so parent bookkeeping still applies;
    ''' non-MenuItem values throw InvalidCastException.
    ''' </summary>
    Private Property myIList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return Me.Item(index)
        End Get
        Set(ByVal value As Object)
            Me.Item(index) = CType(value, MenuItem)
        End Set
    End Property
#End Region

#End Region

#Region "Instance Constructor"
    ' Set the owner of the sub-menu item menu items. Before calling
    ' this GoMenu has to have a valid MenuItemCollection,
    ' thus the GoMenu's constructor sets it.
    Public Sub New(ByVal owner As GoMenu)
        MyBase.New()
        ' An owner is required because every add writes it into the item's myParent.
        If owner Is Nothing Then Throw New NullReferenceException("no GoMenu owner for new MenuItemCollection")
        Me.myOwner = owner
    End Sub

#End Region
End Class
#End Region

End Class

''' <summary>
''' Root of a menu tree. It ties the tree to a GoView and may carry an ID.
''' </summary>
<Serializable()> _
Public Class GoContextMenu
    Inherits GoMenu

#Region "Properties"
    Private myID As String
    Public Property ID() As String
        Get
            Return myID
        End Get
        Set(ByVal value As String)
            myID = value
        End Set
    End Property

    Private myView As GoView
    Public ReadOnly Property View() As GoView
        Get
            Return myView
        End Get
    End Property
#End Region

#Region "Instance Constructor"
    Public Sub New(ByVal view As GoView)
        myView = view
    End Sub

    Public Sub New(ByVal view As GoView, ByVal id As String)
        myView = view
        Me.ID = id
    End Sub
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Find the GoView that contains the MenuItem m
    ''' </summary>
    ''' <param name="m"></param>
    ''' <returns></returns>
    Public Overloads Shared Function FindView(ByVal m As MenuItem) As GoView
        ' Climbs through MenuItem parents recursively until a GoContextMenu supplies the view.
        ' Returns Nothing for a Nothing item or a chain that ends elsewhere.
        If m Is Nothing Then Return Nothing
        Dim parent As GoMenu = m.Parent
        If TypeOf parent Is MenuItem Then
            Return GoContextMenu.FindView(CType(parent, MenuItem))
        ElseIf TypeOf parent Is GoContextMenu Then
            Return CType(parent, GoContextMenu).View
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Instance Methods"
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As GoContextMenu = TryCast(obj, GoContextMenu)
        If other Is Nothing Then Return False
        ' Shared String.Equals treats two Nothing IDs as equal.
        If Not String.Equals(Me.ID, other.ID) Then Return False
        If Not (Me.MenuItems.Equals(other.MenuItems)) Then Return False
        Return True
    End Function
    Public Overloads Overrides Function GetHashCode() As Integer
        Dim h As Integer = 0
        ' A Nothing ID adds nothing to the hash, matching Equals.
        If Me.ID IsNot Nothing Then h = h Xor Me.ID.GetHashCode
        Return h Xor Me.MenuItems.GetHashCode
    End Function
    Public Overloads Overrides Function ToString() As String
        ' Yields a script literal: the quoted ID when set, for example 'm1'. Otherwise an array
        ' starting with an empty entry: no items gives new Array(''), items A and B give new
        ' Array('',A,B).
        If Me.ID IsNot Nothing Then
            Return "'" & Me.ID & "'"
        End If
        Dim result As String
        result = "new Array('"
        result &= "'"
        For Each item As MenuItem In Me.MenuItems
            result &= "," & item.ToString
        Next
        result &= ")"
        Return result
    End Function
#End Region

End Class
End Namespace 'MimeVex.GoWeb
