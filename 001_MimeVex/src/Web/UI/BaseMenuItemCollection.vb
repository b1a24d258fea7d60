' Typed collections over NavigationNodeCollection for menu items and tab strip tabs. When an item
' is added or inserted under a parent whose looks are already applied, the item gets its looks at
' once, so that it matches its siblings. TabStripTabCollection turns the Friend members into
' public ones typed for TabStripTab and passes each call down through this chain.
Option Explicit On 
Option Strict On

Imports System

Namespace Web.UI

#Region " BaseItemCollection "
<System.ComponentModel.ToolboxItem(False)> _
Public MustInherit Class BaseMenuItemCollection
    Inherits NavigationNodeCollection
    Implements IList

    Public Sub New(ByVal oControl As BaseMenu, ByVal oParent As BaseMenuItem)
        MyBase.New(oControl, oParent)
    End Sub

    ''' <summary>
    ''' The cast throws if the stored node is not a BaseMenuItem.
    ''' </summary>
    Default Friend Shadows ReadOnly Property Item(ByVal index As Integer) As BaseMenuItem
        Get
            Return CType(MyBase.Item(index), BaseMenuItem)
        End Get
    End Property

    Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return CType(MyBase.Item(index), BaseMenuItem)
        End Get
        Set(ByVal Value As Object)
            ' Writing through IList goes straight to NodeList and skips the looks step that Add
            ' and Insert perform.
            NodeList.Item(index) = CType(Value, BaseMenuItem)
        End Set
    End Property

    Friend Shadows Function Add(ByVal item As BaseMenuItem) As Integer
        Dim retval As Integer
        retval = MyBase.Add(item)
        ' Looks are applied only when the item has both a parent item and a parent menu, and the
        ' parent has already applied its own. An item added earlier, before the parent applied its
        ' looks, is left as it is.
        If Not item.ParentItem Is Nothing AndAlso Not item.ParentBaseMenu Is Nothing Then
            If item.ParentItem.m_bLooksApplied Then
                item.ApplyLooks()
            End If
        End If
        Return retval
    End Function

    Friend Shadows Function Contains(ByVal item As BaseMenuItem) As Boolean
        Return MyBase.Contains(item)
    End Function

    Friend Shadows Function IndexOf(ByVal item As BaseMenuItem) As Integer
        Return MyBase.IndexOf(item)
    End Function

    Friend Shadows Sub Insert(ByVal index As Integer, ByVal item As BaseMenuItem)
        MyBase.Insert(index, item)
        If Not item.ParentItem Is Nothing AndAlso Not item.ParentBaseMenu Is Nothing Then
            If item.ParentItem.m_bLooksApplied Then
                item.ApplyLooks()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removal does not reverse any looks applied to the item.
    ''' </summary>
    Friend Shadows Sub Remove(ByVal item As BaseMenuItem)
        MyBase.Remove(item)
    End Sub

End Class
#End Region

<System.ComponentModel.ToolboxItem(False)> _
    Public Class TabStripTabCollection
    Inherits BaseMenuItemCollection
    Implements IList

    Public Sub New(ByVal oTabStrip As TabStrip, ByVal oParent As TabStripTab)
        MyBase.New(oTabStrip, oParent)
    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As TabStripTab
        Get
            ' The cast throws if the stored node is not a TabStripTab.
            Return CType(NodeList.Item(index), TabStripTab)
        End Get
    End Property

    Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return CType(NodeList.Item(index), TabStripTab)
        End Get
        Set(ByVal Value As Object)
            NodeList.Item(index) = CType(Value, TabStripTab)
        End Set
    End Property

    ''' <summary>
    ''' MyBase.Add is the BaseMenuItemCollection version, so a tab added here also goes through the
    ''' looks check.
    ''' </summary>
    Public Shadows Function Add(ByVal tab As TabStripTab) As Integer
        Return MyBase.Add(tab)
    End Function

    Public Shadows Function Contains(ByVal tab As TabStripTab) As Boolean
        Return MyBase.Contains(tab)
    End Function

    Public Shadows Function IndexOf(ByVal tab As TabStripTab) As Integer
        Return MyBase.IndexOf(tab)
    End Function

    Public Shadows Sub Insert(ByVal index As Integer, ByVal tab As TabStripTab)
        MyBase.Insert(index, tab)
    End Sub

    Public Shadows Sub Remove(ByVal tab As TabStripTab)
        MyBase.Remove(tab)
    End Sub

End Class

End Namespace
