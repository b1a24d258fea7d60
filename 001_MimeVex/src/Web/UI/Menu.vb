Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' A menu of nested lists of links; submenus open through the style sheet's :hover rules.
    ''' </summary>
    <ToolboxData("<{0}:Menu runat=server></{0}:Menu>")> _
    Public Class Menu
        Inherits BaseMenu

        ''' <summary>
        ''' Root collection, built with this menu as navigator and no parent. Items added at the top
        ''' therefore get Navigator set to this menu and ParentNode left as Nothing.
        ''' </summary>
        Private _items As MenuItemCollection

        Public Sub New()
            _items = New MenuItemCollection(Me, Nothing)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Items() As MenuItemCollection
            Get
                Return _items
            End Get
        End Property

        ''' <summary>
        ''' Hands BaseMenu the same collection that Items returns, so items added through either one
        ''' are the same items.
        ''' </summary>
        Protected Overrides ReadOnly Property RootNodes() As NavigationNodeCollection
            Get
                Return _items
            End Get
        End Property

        ''' <summary>
        ''' Returns a MenuItem, the node type this control supplies whenever BaseMenu asks for a new
        ''' node.
        ''' </summary>
        Protected Overrides Function CreateNode() As NavigationNode
            Return New MenuItem
        End Function

        ''' <summary>
        ''' When set, the children of the item with this ID form the top row.
        ''' </summary>
        <DefaultValue("")> _
        Public Property RenderRootItemId() As String
            Get
                Dim o As Object = ViewState("RenderRootItemId")
                ' An unset ID reads as "", which RenderContents treats as meaning no root item.
                If o Is Nothing Then Return ""
                Return CStr(o)
            End Get
            Set(ByVal Value As String)
                ViewState("RenderRootItemId") = Value
            End Set
        End Property

        ''' <summary>
        ''' When True, each submenu has an empty frame behind it, so windowed elements of the page
        ''' (select boxes, plug-ins) do not show through it.
        ''' </summary>
        <DefaultValue(False)> _
        Public Property OverlayWindowedElements() As Boolean
            Get
                Dim o As Object = ViewState("OverlayWindowedElements")
                If o Is Nothing Then Return False
                Return CBool(o)
            End Get
            Set(ByVal Value As Boolean)
                ViewState("OverlayWindowedElements") = Value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            ' The base attributes are added first. The default class "menu" is added only when no
            ' CssClass was given, so a CssClass that is set replaces it rather than being added to
            ' it.
            If CssClass = "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "menu")
        End Sub

        Protected Overrides Sub RenderListStart(ByVal writer As HtmlTextWriter, ByVal depth As Integer)
            ' Depth 0 is the top row, so only submenus get the empty iframe. It is written at the
            ' start of each nested list when OverlayWindowedElements is True.
            If depth > 0 AndAlso OverlayWindowedElements Then
                writer.Write("<iframe src=""about:blank"" frameborder=""0""></iframe>")
            End If
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim top As NavigationNodeCollection = _items
            ' With RenderRootItemId set, the matching item's children become the depth-0 list; for
            ' example, an ID that names a Products item renders that item's children as the top
            ' row. An ID that matches no item renders no list at all inside the menu's tag.
            If RenderRootItemId <> "" Then
                Dim root As NavigationNode = FindNodeById(_items, RenderRootItemId)
                If root Is Nothing Then Return
                top = root.nodes
            End If
            RenderNodeList(writer, top, 0)
        End Sub
    End Class

    <ToolboxItem(False)> _
    Public Class MenuItem
        Inherits BaseMenuItem

        Public Sub New()
            ' A child collection gets no navigator and this item as its parent. A child's
            ' Navigator then resolves by walking up through ParentNode to the top item, whose
            ' Navigator was set by the menu's collection.
            nodes = New MenuItemCollection(Nothing, Me)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Items() As MenuItemCollection
            Get
                ' The cast holds only while nodes is still the MenuItemCollection set in the
                ' constructor.
                Return CType(nodes, MenuItemCollection)
            End Get
        End Property
    End Class

    <ToolboxItem(False)> _
    Public Class MenuItemCollection
        Inherits BaseMenuItemCollection
        Implements IList, ICollection, IEnumerable

        Public Sub New(ByVal oMenu As Menu, ByVal oParent As MenuItem)
            MyBase.New(oMenu, oParent)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MenuItem
            Get
                ' The base Add accepts any NavigationNode, so a node of another type added through
                ' the base class makes this cast throw InvalidCastException.
                Return CType(NodeList(index), MenuItem)
            End Get
        End Property

        Overloads Function Add(ByVal item As MenuItem) As Integer
            Return MyBase.Add(item)
        End Function
        Overloads Function Contains(ByVal item As MenuItem) As Boolean
            Return MyBase.Contains(item)
        End Function
        Overloads Function IndexOf(ByVal item As MenuItem) As Integer
            Return MyBase.IndexOf(item)
        End Function
        Overloads Sub Insert(ByVal index As Integer, ByVal item As MenuItem)
            MyBase.Insert(index, item)
        End Sub
        Overloads Sub Remove(ByVal item As MenuItem)
            MyBase.Remove(item)
        End Sub

        ''' <summary>
        ''' This setter writes the list slot directly, so, unlike Add and Insert, it does not set
        ''' the new item's ParentNode or Navigator. A value that is not a MenuItem throws
        ''' InvalidCastException.
        ''' </summary>
        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return CType(NodeList(index), MenuItem)
            End Get
            Set(ByVal Value As Object)
                NodeList(index) = CType(Value, MenuItem)
            End Set
        End Property
    End Class
End Namespace
