Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' A navigation bar of groups of links. PreviousUrl and NextUrl give the leaf items next to
    ''' the requested page's leaf, in document order.
    ''' </summary>
    <ToolboxData("<{0}:NavBar runat=server></{0}:NavBar>")> _
    Public Class NavBar
        Inherits BaseMenu

        Private _items As NavBarItemCollection

        Public Sub New()
            ' Root collection, with this bar as navigator and no parent.
            _items = New NavBarItemCollection(Me, Nothing)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Items() As NavBarItemCollection
            Get
                Return _items
            End Get
        End Property

        Protected Overrides ReadOnly Property RootNodes() As NavigationNodeCollection
            Get
                Return _items
            End Get
        End Property

        Protected Overrides Function CreateNode() As NavigationNode
            Return New NavBarItem
        End Function

        ''' <summary>
        ''' A depth-first walk that keeps only nodes without children, in document order. Groups
        ''' A(a1, a2) and B(b1) give a1, a2, b1, so group items themselves never count as
        ''' neighbours.
        ''' </summary>
        Private Shared Sub CollectLeaves(ByVal nodes As NavigationNodeCollection, ByVal leaves As ArrayList)
            For Each node As NavigationNode In nodes
                If node.nodes Is Nothing OrElse node.nodes.Count = 0 Then
                    leaves.Add(node)
                Else
                    CollectLeaves(node.nodes, leaves)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The absolute URL of the leaf offset places from the current page's leaf, or "".
        ''' </summary>
        Private Function NeighbourUrl(ByVal offset As Integer) As String
            Dim leaves As New ArrayList
            CollectLeaves(_items, leaves)
            ' The leaf URLs are compared with the request's FilePath. HttpContext.Current must
            ' exist, so this only works while a request is being handled.
            Dim path As String = HttpContext.Current.Request.FilePath
            For i As Integer = 0 To leaves.Count - 1
                Dim url As String = CType(leaves(i), NavigationNode).NavigateUrl
                ' Leaves without a URL never match but still hold a place in the list. The first
                ' leaf whose absolute URL equals the path, ignoring case, wins.
                If url <> "" AndAlso String.Compare(AbsoluteUrl(url), path, True) = 0 Then
                    ' Stepping past either end gives "". From b1, an offset of 1 finds nothing,
                    ' while from a2 the same offset crosses into group B and returns b1's URL.
                    If i + offset < 0 OrElse i + offset >= leaves.Count Then Return ""
                    Return AbsoluteUrl(CType(leaves(i + offset), NavigationNode).NavigateUrl)
                End If
            Next
            Return ""
        End Function

        <Browsable(False)> _
        Public ReadOnly Property PreviousUrl() As String
            Get
                ' Each read rebuilds the leaf list, so reading both PreviousUrl and NextUrl walks
                ' the tree twice.
                Return NeighbourUrl(-1)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property NextUrl() As String
            Get
                Return NeighbourUrl(1)
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            ' The default class "navbar" is added only when no CssClass is set.
            If CssClass = "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "navbar")
        End Sub
    End Class

    <ToolboxItem(False)> _
    Public Class NavBarItem
        Inherits BaseMenuItem

        Public Sub New()
            ' Children get this item as their parent and find their navigator through it.
            nodes = New NavBarItemCollection(Nothing, Me)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Items() As NavBarItemCollection
            Get
                Return CType(nodes, NavBarItemCollection)
            End Get
        End Property
    End Class
End Namespace
