' Wraps NavigationNodeCollection with members typed to SiteMapNode, so callers add, find, insert
' and remove site-map nodes without casting. The items live in the base class's nodeList; each
' method here casts or forwards to the matching base member. Untyped access through IList goes
' through the private IListItem property.
Imports System.ComponentModel

Namespace Web.UI

''' <summary>
''' A SiteMapNode collection.
''' </summary>
<ToolboxItem(False)> _
Public Class SiteMapNodeCollection
    Inherits NavigationNodeCollection
    Implements System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable

    ''' <summary>
    ''' Both arguments go straight to the base constructor, and this class keeps no state of its
    ''' own.
    ''' </summary>
    Public Sub New(ByVal oSiteMap As SiteMap, ByVal oParent As SiteMapNode)
        MyBase.New(oSiteMap, oParent)
    End Sub


    ''' <summary>
    ''' Gets the specified SiteMapNode.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As SiteMapNode
        Get
            Return DirectCast(nodeList(index), SiteMapNode)
        End Get
    End Property

    ''' <summary>
    ''' Backs IList.Item for untyped callers. In the setter, DirectCast throws InvalidCastException
    ''' for any value that is not a SiteMapNode, so such a value never reaches nodeList through this
    ''' path.
    ''' </summary>
    Private Overloads Property IListItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return DirectCast(nodeList(index), SiteMapNode)
        End Get
        Set(ByVal value As Object)
            nodeList(index) = DirectCast(value, SiteMapNode)
        End Set
    End Property

    ''' <summary>
    ''' These overloads only narrow the parameter to SiteMapNode, and the base member supplies every
    ''' result.
    ''' </summary>
    Public Overloads Function Add(ByVal item As SiteMapNode) As Integer
        Return MyBase.Add(item)
    End Function


    Public Overloads Function Contains(ByVal item As SiteMapNode) As Boolean
        Return MyBase.Contains(item)
    End Function


    Public Overloads Function IndexOf(ByVal item As SiteMapNode) As Integer
        Return MyBase.IndexOf(item)
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As SiteMapNode)
        MyBase.Insert(index, item)
    End Sub


    Public Overloads Sub Remove(ByVal item As SiteMapNode)
        MyBase.Remove(item)
    End Sub

End Class
End Namespace
