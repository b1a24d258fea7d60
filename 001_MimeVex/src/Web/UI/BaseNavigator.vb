Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Xml

Namespace Web.UI
    ''' <summary>
    ''' Base of the navigation controls. Its nodes come from a site-map XML file: every element
    ''' under the document element is a node, its attributes are the node's properties and
    ''' nesting gives child nodes. Nodes are not kept in ViewState.
    ''' </summary>
    Public MustInherit Class BaseNavigator
        Inherits WebControl

        Private _siteMapXmlFile As String = ""

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        ''' <summary>
        ''' The root collection of the control.
        ''' </summary>
        Protected MustOverride ReadOnly Property RootNodes() As NavigationNodeCollection

        ''' <summary>
        ''' Makes a node of the control's own type.
        ''' </summary>
        Protected MustOverride Function CreateNode() As NavigationNode

        ''' <summary>
        ''' App-relative path of the site-map XML file. Setting it loads the file at once and
        ''' replaces the root nodes, so the nodes can be read on the next line.
        ''' </summary>
        <DefaultValue("")> _
        Public Property SiteMapXmlFile() As String
            Get
                Return _siteMapXmlFile
            End Get
            Set(ByVal Value As String)
                _siteMapXmlFile = Value
                Dim doc As New XmlDocument
                doc.Load(HttpContext.Current.Server.MapPath(Value))
                RootNodes.Clear()
                LoadNodes(doc.DocumentElement, RootNodes)
            End Set
        End Property

        Private Sub LoadNodes(ByVal parent As XmlElement, ByVal target As NavigationNodeCollection)
            For Each child As XmlNode In parent.ChildNodes
                If TypeOf child Is XmlElement Then
                    Dim node As NavigationNode = CreateNode()
                    For Each attribute As XmlAttribute In child.Attributes
                        node.Properties(attribute.Name) = attribute.Value
                    Next
                    target.Add(node)
                    LoadNodes(CType(child, XmlElement), node.nodes)
                End If
            Next
        End Sub

#Region "Shared helpers"
        ''' <summary>
        ''' The URL as the browser asks for it: "~/" is resolved against the application.
        ''' </summary>
        Friend Shared Function AbsoluteUrl(ByVal url As String) As String
            If url.StartsWith("~/") Then Return VirtualPathUtility.ToAbsolute(url)
            Return url
        End Function

        ''' <summary>
        ''' The first node, in document order, whose NavigateUrl is the requested page.
        ''' </summary>
        Friend Shared Function FindCurrentNode(ByVal nodes As NavigationNodeCollection) As NavigationNode
            Dim path As String = HttpContext.Current.Request.FilePath
            For Each node As NavigationNode In nodes
                If node.NavigateUrl <> "" AndAlso String.Compare(AbsoluteUrl(node.NavigateUrl), path, True) = 0 Then Return node
                If node.nodes IsNot Nothing Then
                    Dim found As NavigationNode = FindCurrentNode(node.nodes)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The first node, in document order, with the given ID.
        ''' </summary>
        Friend Shared Function FindNodeById(ByVal nodes As NavigationNodeCollection, ByVal id As String) As NavigationNode
            For Each node As NavigationNode In nodes
                If node.ID = id Then Return node
                If node.nodes IsNot Nothing Then
                    Dim found As NavigationNode = FindNodeById(node.nodes, id)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A link to the node, or its text when it has no URL.
        ''' </summary>
        Friend Shared Sub RenderNodeLink(ByVal writer As HtmlTextWriter, ByVal node As NavigationNode)
            If node.NavigateUrl <> "" Then
                writer.Write("<a href=""" & HttpUtility.HtmlAttributeEncode(AbsoluteUrl(node.NavigateUrl)) & """>" & HttpUtility.HtmlEncode(node.Text) & "</a>")
            Else
                writer.Write("<span>" & HttpUtility.HtmlEncode(node.Text) & "</span>")
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Renders the nodes as nested lists of links.
        ''' </summary>
        Protected Sub RenderNodeList(ByVal writer As HtmlTextWriter, ByVal nodes As NavigationNodeCollection, ByVal depth As Integer)
            If nodes Is Nothing OrElse nodes.Count = 0 Then Return
            RenderListStart(writer, depth)
            writer.Write("<ul>")
            For Each node As NavigationNode In nodes
                Dim css As String = CStr(node.Properties("CssClass"))
                If css <> "" Then
                    writer.Write("<li class=""" & HttpUtility.HtmlAttributeEncode(css) & """>")
                Else
                    writer.Write("<li>")
                End If
                RenderNodeLink(writer, node)
                RenderNodeList(writer, node.nodes, depth + 1)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub

        ''' <summary>
        ''' Called before each list; depth 0 is the top list.
        ''' </summary>
        Protected Overridable Sub RenderListStart(ByVal writer As HtmlTextWriter, ByVal depth As Integer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            RenderNodeList(writer, RootNodes, 0)
        End Sub
    End Class

    ''' <summary>
    ''' Base of the menu-like navigators: item looks that items do not set come from here.
    ''' </summary>
    Public MustInherit Class BaseMenu
        Inherits BaseNavigator

        ''' <summary>
        ''' CssClass of the items that set none.
        ''' </summary>
        <DefaultValue("")> _
        Public Property DefaultItemCssClass() As String
            Get
                Dim o As Object = ViewState("DefaultItemCssClass")
                If o Is Nothing Then Return ""
                Return CStr(o)
            End Get
            Set(ByVal Value As String)
                ViewState("DefaultItemCssClass") = Value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            For Each item As BaseMenuItem In RootNodes
                item.ApplyLooks()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' An item of a menu-like navigator.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class BaseMenuItem
        Inherits NavigationNode

        Friend m_bLooksApplied As Boolean

        <Browsable(False)> _
        Public ReadOnly Property ParentItem() As BaseMenuItem
            Get
                Return TryCast(ParentNode, BaseMenuItem)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ParentBaseMenu() As BaseMenu
            Get
                Return TryCast(Navigator, BaseMenu)
            End Get
        End Property

        <DefaultValue("")> _
        Public Property CssClass() As String
            Get
                Dim actualValue As String = CType(Me.Properties("CssClass"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                Me.Properties("CssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' Fills the looks the item leaves unset from its menu, then does the same for its children.
        ''' </summary>
        Friend Sub ApplyLooks()
            If ParentBaseMenu IsNot Nothing AndAlso CssClass = "" AndAlso ParentBaseMenu.DefaultItemCssClass <> "" Then
                CssClass = ParentBaseMenu.DefaultItemCssClass
            End If
            If nodes IsNot Nothing Then
                For Each child As BaseMenuItem In nodes
                    child.ApplyLooks()
                Next
            End If
            m_bLooksApplied = True
        End Sub
    End Class
End Namespace
