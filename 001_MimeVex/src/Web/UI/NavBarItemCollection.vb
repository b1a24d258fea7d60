' Provides a NavBarItem-typed view over the item list held by BaseMenuItemCollection, owned by a
' NavBar under a parent item. Each typed method forwards to the base implementation. The indexers
' read the base's nodeList and cast entries to NavBarItem, so an entry of another type raises
' InvalidCastException when it is read.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI


Namespace Web.UI
    <ToolboxItem(False)> _
    Public Class NavBarItemCollection
        Inherits BaseMenuItemCollection
        Implements IList, ICollection, IEnumerable

#Region "Public"
        ''' <summary>
        ''' Owner and parent both go to the base constructor; nothing is stored in this class.
        ''' </summary>
        Public Sub New(ByVal oNavBar As NavBar, ByVal oParent As NavBarItem)
            MyBase.New(oNavBar, oParent)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As NavBarItem
            Get
                Return CType(nodeList(index), NavBarItem)
            End Get
        End Property
        ''' <summary>
        ''' These overloads accept only NavBarItem arguments for callers holding this type, and
        ''' return the base's results unchanged.
        ''' </summary>
        Overloads Function Add(ByVal item As NavBarItem) As Integer
            Return MyBase.Add(item)
        End Function
        Overloads Function Contains(ByVal item As NavBarItem) As Boolean
            Return MyBase.Contains(item)
        End Function
        Overloads Function IndexOf(ByVal item As NavBarItem) As Integer
            Return MyBase.IndexOf(item)
        End Function
        Overloads Sub Insert(ByVal index As Integer, ByVal item As NavBarItem)
            MyBase.Insert(index, item)
        End Sub
        Overloads Sub Remove(ByVal item As NavBarItem)
            MyBase.Remove(item)
        End Sub
#End Region

#Region "Private"
#Region "Overrides"
        ''' <summary>
        ''' Non-generic IList indexer; the setter casts the incoming object first, so a value that
        ''' is neither a NavBarItem nor Nothing throws InvalidCastException before nodeList changes.
        ''' </summary>
        Private Property IItemList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return CType(nodeList(index), NavBarItem)
            End Get
            Set(ByVal Value As Object)
                nodeList(index) = CType(Value, NavBarItem)
            End Set
        End Property
#End Region
#End Region

    End Class
End Namespace
