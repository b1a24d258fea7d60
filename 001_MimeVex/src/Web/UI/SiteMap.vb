Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI

Namespace Web.UI
    Public Enum SiteMapLayout
        Tree
        Breadcrumbs
    End Enum

    ''' <summary>
    ''' A site map, shown as a tree of links or as the breadcrumbs of the selected node.
    ''' </summary>
    <ToolboxData("<{0}:SiteMap runat=server></{0}:SiteMap>")> _
    Public Class SiteMap
        Inherits BaseNavigator

        ''' <summary>
        ''' This is the root collection, created with this control as owner and no parent node.
        ''' RootNodes hands it to the base navigator.
        ''' </summary>
        Private _nodes As SiteMapNodeCollection
        ''' <summary>
        ''' This is set only through SelectedNode and is kept in a field, not ViewState, so it holds
        ''' for the current request only.
        ''' </summary>
        Private _selectedNode As SiteMapNode

        Public Sub New()
            _nodes = New SiteMapNodeCollection(Me, Nothing)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Nodes() As SiteMapNodeCollection
            Get
                Return _nodes
            End Get
        End Property

        Protected Overrides ReadOnly Property RootNodes() As NavigationNodeCollection
            Get
                Return _nodes
            End Get
        End Property

        Protected Overrides Function CreateNode() As NavigationNode
            Return New SiteMapNode
        End Function

        <DefaultValue(SiteMapLayout.Tree)> _
        Public Property SiteMapLayout() As SiteMapLayout
            Get
                ' An unset ViewState entry gives the default Tree. The enum type has to be written
                ' as Web.UI.SiteMapLayout because this property hides its name.
                Dim o As Object = ViewState("SiteMapLayout")
                If o Is Nothing Then Return Web.UI.SiteMapLayout.Tree
                Return CType(o, SiteMapLayout)
            End Get
            Set(ByVal Value As SiteMapLayout)
                ViewState("SiteMapLayout") = Value
            End Set
        End Property

        ''' <summary>
        ''' HTML written between two breadcrumbs.
        ''' </summary>
        <DefaultValue("")> _
        Public Property BreadcrumbsSeparatorString() As String
            Get
                Dim o As Object = ViewState("BreadcrumbsSeparatorString")
                If o Is Nothing Then Return ""
                Return CStr(o)
            End Get
            Set(ByVal Value As String)
                ViewState("BreadcrumbsSeparatorString") = Value
            End Set
        End Property

        ''' <summary>
        ''' The node set in this request, otherwise the node of the requested page, or Nothing.
        ''' </summary>
        <Browsable(False)> _
        Public Property SelectedNode() As SiteMapNode
            Get
                If _selectedNode IsNot Nothing Then Return _selectedNode
                ' When nothing has been set, the node is looked up in the root collection on every
                ' read, so the result follows the requested page.
                Return CType(FindCurrentNode(_nodes), SiteMapNode)
            End Get
            Set(ByVal Value As SiteMapNode)
                _selectedNode = Value
            End Set
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' Any layout other than Breadcrumbs leaves rendering entirely to the base navigator.
            If SiteMapLayout <> Web.UI.SiteMapLayout.Breadcrumbs Then
                MyBase.RenderContents(writer)
                Return
            End If
            ' The value is read once, so the lookup behind SelectedNode is not repeated. When
            ' there is no selected node, nothing at all is written.
            Dim selected As SiteMapNode = SelectedNode
            If selected Is Nothing Then Return
            ' The walk starts at the parent and inserts each node at the front, so the list runs
            ' root first. For root > Products > Shoes with Shoes selected, the list is [root,
            ' Products].
            Dim path As New ArrayList
            Dim node As NavigationNode = selected.ParentNode
            While node IsNot Nothing
                path.Insert(0, node)
                node = node.ParentNode
            End While
            ' Each ancestor is written as a link followed by the separator, which is not encoded.
            ' So the last separator falls just before the selected node: root, sep, Products, sep,
            ' then Shoes.
            For Each ancestor As NavigationNode In path
                RenderNodeLink(writer, ancestor)
                writer.Write(BreadcrumbsSeparatorString)
            Next
            ' The selected node is written as encoded plain text, not as a link. A selected root
            ' node produces only this span.
            writer.Write("<span>" & HttpUtility.HtmlEncode(selected.Text) & "</span>")
        End Sub
    End Class

    <ToolboxItem(False)> _
    Public Class SiteMapNode
        Inherits NavigationNode

        Public Sub New()
            ' The child collection has no owning control and this node as parent. Nodes below
            ' reads the same inherited field, typed for this class.
            MyBase.nodes = New SiteMapNodeCollection(Nothing, Me)
        End Sub

        <Browsable(False)> _
        Public Shadows ReadOnly Property Nodes() As SiteMapNodeCollection
            Get
                Return CType(MyBase.nodes, SiteMapNodeCollection)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A cell of the site map's table layout.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class SiteMapTableCell
        Inherits System.Web.UI.WebControls.TableCell
    End Class
End Namespace
