' Renders a hidden context menu as a div of anchor links, and emits client script that builds a
' JavaScript menu object bound to that div through the control's ClientID. OnLoad registers the
' Menu.js and Common.js includes through GetResourceUrl, either as embedded web resources or from
' a static directory. OnPreRender registers the startup script built by jsObject, and Render
' writes the markup. Appearance settings are kept in ViewState, and each getter returns a fixed
' default while its key is unset. The MenuItems collection is filled from the control's inner
' markup, as ParseChildren directs.
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Text
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Reflection

Namespace Web.UI.DayPilot
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.Menu)), Designer(GetType(System.Web.UI.Design.ControlDesigner)), ParseChildren(True, "MenuItems"), PersistChildren(False), ThemeableAttribute(True), DefaultProperty(Nothing)> _
    <AspNetHostingPermission(System.Security.Permissions.SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal)> _
    <AspNetHostingPermission(System.Security.Permissions.SecurityAction.LinkDemand, Level:=AspNetHostingPermissionLevel.Minimal)> _
    Public Class DayPilotMenu
        Inherits Control
        ''' <summary>
        ''' Held in a plain field rather than in ViewState; MenuItems hands out this same instance
        ''' and Render iterates it.
        ''' </summary>
        Private items As New MenuItemCollection

        ''' <summary>
        ''' In embedded mode the resource name is the fixed prefix plus the file, so "Menu.js"
        ''' becomes "MimeVex.Web.UI.Resource.DayPilot.Menu.js"; this mode needs Page to be set.
        ''' </summary>
        Friend Function GetResourceUrl(ByVal file As String) As String
            If Not Me.ResourcesStatic Then
                Return Me.Page.ClientScript.GetWebResourceUrl(GetType(DayPilotMenu), "MimeVex.Web.UI.Resource.DayPilot." & file)
            End If

            ' In static mode the directory gets a trailing slash if it lacks one, so "/res" plus
            ' "Menu.js" gives "/res/Menu.js". An unset path falls back to "./", which ResolveUrl
            ' resolves relative to the control.
            Dim path As String = ResourcesPath
            If String.IsNullOrEmpty(path) Then
                path = "./"
            End If
            If Not path.EndsWith("/") Then
                path = path & "/"
            End If
            Return ResolveUrl(path & file)
        End Function

        ''' <summary>
        ''' Builds the inline script that creates the client object. The constructor receives
        ''' ClientID, the same id Render writes on the div, and the border string repeats the colour
        ''' Render uses so both sides draw the same border.
        ''' </summary>
        Private Function jsObject() As String
            Dim sb As New StringBuilder
            sb.AppendLine("<script type='text/javascript'>")
            sb.AppendLine(String.Format("/* DayPilotPro: {0} */", Assembly.GetExecutingAssembly().GetName().Version))
            ' The variable name is ClientObjectName, which falls back to ClientID, so with no name
            ' set the global variable and the element id are the same string.
            sb.AppendLine("var " & Me.ClientObjectName & " = new DayPilotMenu.Menu('" & Me.ClientID & "');")
            sb.AppendLine(Me.ClientObjectName & ".border = '1px solid " & ColorTranslator.ToHtml(Me.MenuBorderColor) & "';")
            sb.AppendLine(Me.ClientObjectName & ".zIndex = " & Me.ZIndex & ";")
            sb.AppendLine("</script>")
            Return sb.ToString()
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' Guarded by the untyped "menu.js" key, so several menus on one page still emit the
            ' include only once.
            If Not Page.ClientScript.IsClientScriptIncludeRegistered("menu.js") Then
                Page.ClientScript.RegisterClientScriptInclude("menu.js", GetResourceUrl("Menu.js"))
            End If
            ' Registered under the menu's type, so several menus on a page share a single include.
            Page.ClientScript.RegisterClientScriptInclude(GetType(DayPilotMenu), "common.js", GetResourceUrl("Common.js"))
        End Sub


        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Keyed by ClientID plus "_init", so each menu instance gets its own initialisation
            ' script. Building it in PreRender picks up property values set during earlier page
            ' events.
            Ajax.ScriptManagerHelper.RegisterStartupScript(Me, GetType(DayPilotMenu), ClientID & "_init", jsObject(), False)
        End Sub

        ''' <summary>
        ''' Attributes and styles added to the writer apply to the next RenderBeginTag call only, so
        ''' each batch must come directly before the tag it belongs to. The div starts with display
        ''' none and stays invisible until client script shows it.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            writer.AddAttribute("id", ClientID)
            writer.AddStyleAttribute("border", "1px solid " & ColorTranslator.ToHtml(MenuBorderColor))
            writer.AddStyleAttribute("background-color", ColorTranslator.ToHtml(MenuBackColor))
            writer.AddStyleAttribute("font-size", MenuFontSize)
            writer.AddStyleAttribute("display", "none")

            writer.RenderBeginTag("div")


            ' The title is a bold block span inside the div, separated from the items by a bottom
            ' border in the menu border colour.
            If ShowMenuTitle Then
                writer.AddStyleAttribute("font-weight", "bold")
                writer.AddStyleAttribute("display", "block")
                writer.AddStyleAttribute("background-color", ColorTranslator.ToHtml(MenuTitleBackColor))
                writer.AddStyleAttribute("padding", "2px 20px 2px 10px")
                writer.AddStyleAttribute("border-bottom", "1px solid " & ColorTranslator.ToHtml(MenuBorderColor))
                writer.AddStyleAttribute("cursor", "default")
                writer.RenderBeginTag("span")
                writer.Write(MenuTitle)
                writer.RenderEndTag()
            End If

            ' An item whose text is "-" renders nothing itself; it sets this flag so the next real
            ' item gets a top border. For A, "-", B the output is A then B, with a border line
            ' above B. Two dashes in a row still give one line, and a trailing dash draws nothing.
            Dim separator As Boolean = False

            For Each i As MenuItem In MenuItems


                If i.Text = "-" Then
                    separator = True 'move to the next line
                    Continue For
                End If

                ' In design mode every item gets an empty href, so the designer preview wires up
                ' no script or navigation.
                If DesignMode Then
                    writer.AddAttribute("href", String.Empty)
                Else
                    Select Case i.Action
                        Case MenuItemAction.NavigateUrl
                            'url variant 
                            If String.IsNullOrEmpty(i.NavigateUrl) Then
                                writer.AddAttribute("href", String.Empty)
                            Else
                                writer.AddAttribute("href", ResolveUrl(i.NavigateUrl))
                            End If
                        Case MenuItemAction.JavaScript
                            ' The handler sets local variables e and command before running the
                            ' item's own JavaScript, so that code can read them. e comes from the
                            ' first truthy of the parent node's event, selection or resource
                            ' property, and the closing return false stops the "#" href from
                            ' navigating.
                            writer.AddAttribute("onclick", "var e = this.parentNode.event || this.parentNode.selection || this.parentNode.resource; var command = '" & i.Command & "'; " & i.JavaScript & "; return false;")
                            writer.AddAttribute("href", "#")
                        Case MenuItemAction.PostBack, MenuItemAction.CallBack
                            ' The client click function receives the anchor, the command and the
                            ' action name as text ("PostBack" or "CallBack").
                            writer.AddAttribute("onclick", "DayPilotMenu.click(this, '" & i.Command & "', '" & i.Action.ToString() & "'); return false;")
                            writer.AddAttribute("href", "#")
                        Case Else
                            ' Any other action value aborts rendering with an exception.
                            Throw New ArgumentOutOfRangeException()
                    End Select
                End If

                ' Target and tooltip are written for every action type, not only for URL items.
                If Not String.IsNullOrEmpty(i.NavigateUrlTarget) Then
                    writer.AddAttribute("target", i.NavigateUrlTarget)
                End If

                If Not String.IsNullOrEmpty(i.ToolTip) Then
                    writer.AddAttribute("title", i.ToolTip)
                End If

                writer.AddStyleAttribute("padding", "2px 20px 2px 10px")
                writer.AddStyleAttribute("display", "block")
                writer.AddStyleAttribute("cursor", "pointer")
                writer.AddStyleAttribute("color", ColorTranslator.ToHtml(MenuItemColor))
                writer.AddStyleAttribute("text-decoration", "none")
                writer.AddStyleAttribute("white-space", "nowrap")

                ' Only the first real item after a "-" gets this border, because the flag is
                ' cleared once the anchor is written.
                If separator Then writer.AddStyleAttribute("border-top", "1px solid " & ColorTranslator.ToHtml(MenuBorderColor))
                writer.RenderBeginTag("a")
                writer.Write(i.Text)
                writer.RenderEndTag()

                'stop drawing a border after the first item
                separator = False

            Next
            writer.RenderEndTag()
        End Sub

        <Description("JavaScript instance name on the client-side. If it is not specified the control ClientID will be used.")> _
        Public Property ClientObjectName() As String
            Get
                ' An empty string counts as unset, just like no value.
                If Not String.IsNullOrEmpty(TryCast(ViewState("ClientObjectName"), String)) Then Return DirectCast(ViewState("ClientObjectName"), String)
                ' In design mode no name is derived, so the getter returns Nothing.
                If Me.DesignMode Then Return Nothing
                Return ClientID
            End Get
            Set(ByVal value As String)
                ViewState("ClientObjectName") = value
            End Set
        End Property

        <Category("Appearance"), Description("Color of the menu background."), TypeConverter(GetType(WebColorConverter))> _
        Public Property MenuBackColor() As Color
            Get
                ' Each colour getter follows the same pattern: an unset key returns a fixed
                ' default and a stored value is read back as a Color. Here the default is white.
                If ViewState("MenuBackColor") Is Nothing Then
                    Return ColorTranslator.FromHtml("#FFFFFF")
                Else
                    Return DirectCast(ViewState("MenuBackColor"), Color)
                End If
            End Get
            Set(ByVal value As Color)
                ViewState("MenuBackColor") = value
            End Set
        End Property

        <Category("Appearance"), Description("Color of the menu border."), TypeConverter(GetType(WebColorConverter))> _
        Public Property MenuBorderColor() As Color
            Get
                ' This colour is used in four places: the div border, the title's bottom border,
                ' the separator lines and the border string passed to the client object.
                If ViewState("MenuBorderColor") Is Nothing Then
                    Return ColorTranslator.FromHtml("#ACA899")
                Else
                    Return DirectCast(ViewState("MenuBorderColor"), Color)
                End If
            End Get
            Set(ByVal value As Color)
                ViewState("MenuBorderColor") = value
            End Set
        End Property

        <DefaultValue("8pt"), Category("Appearance"), Description("Size of the menu font, e.g. ""8pt"".")> _
        Public Property MenuFontSize() As String
            Get
                If ViewState("MenuFontSize") Is Nothing Then
                    Return "8pt"
                Else
                    Return DirectCast(ViewState("MenuFontSize"), String)
                End If
            End Get
            Set(ByVal value As String)
                ViewState("MenuFontSize") = value
            End Set
        End Property

        <Category("Appearance"), Description("Color of the menu item text."), TypeConverter(GetType(WebColorConverter))> _
        Public Property MenuItemColor() As Color
            Get
                If ViewState("MenuItemColor") Is Nothing Then
                    Return ColorTranslator.FromHtml("#2859AB")
                Else
                    Return DirectCast(ViewState("MenuItemColor"), Color)
                End If
            End Get
            Set(ByVal value As Color)
                ViewState("MenuItemColor") = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only and persisted as the inner default property, so inner markup adds to this
        ''' collection instead of replacing it.
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerDefaultProperty)> _
        Public ReadOnly Property MenuItems() As MenuItemCollection
            Get
                Return items
            End Get
        End Property

        <Category("Appearance"), DefaultValue("Event"), Description("Title of the context menu (appears in the menu header).")> _
        Public Property MenuTitle() As String
            Get
                If ViewState("MenuTitle") Is Nothing Then
                    Return "Event"
                Else
                    Return DirectCast(ViewState("MenuTitle"), String)
                End If
            End Get
            Set(ByVal value As String)
                ViewState("MenuTitle") = value
            End Set
        End Property

        <Category("Appearance"), Description("Color of the menu header background."), TypeConverter(GetType(WebColorConverter))> _
        Public Property MenuTitleBackColor() As Color
            Get
                If ViewState("MenuTitleBackColor") Is Nothing Then
                    Return ColorTranslator.FromHtml("#ECE9D8")
                Else
                    Return DirectCast(ViewState("MenuTitleBackColor"), Color)
                End If
            End Get
            Set(ByVal value As Color)
                ViewState("MenuTitleBackColor") = value
            End Set
        End Property

        <Description("Directory part of the URL where static resources are located (ending with a slash). E.g. '/resources/'.")> _
        Public Property ResourcesPath() As String
            Get
                ' Has no default. Null or empty makes GetResourceUrl use "./", and a missing
                ' trailing slash is added there.
                Return DirectCast(ViewState("ResourcesPath"), String)
            End Get
            Set(ByVal value As String)
                ViewState("ResourcesPath") = value
            End Set
        End Property

        <Description("Whether the resources (.js and image files) should be loaded statically (from a directory specified in ResourcesPath."), DefaultValue(False)> _
        Public Property ResourcesStatic() As Boolean
            Get
                ' False by default, which selects embedded web resources over ResourcesPath.
                If ViewState("ResourcesStatic") Is Nothing Then Return False Else Return DirectCast(ViewState("ResourcesStatic"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("ResourcesStatic") = value
            End Set
        End Property


        <Category("Appearance"), Description("Enables or disables context menu title."), DefaultValue(True)> _
        Public Property ShowMenuTitle() As Boolean
            Get
                ' Reads as True until a value is stored, so the title shows by default.
                Return ViewState("ShowMenuTitle") Is Nothing OrElse DirectCast(ViewState("ShowMenuTitle"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowMenuTitle") = value
            End Set
        End Property

        <Category("Behavior"), Description("Z-index of the menu."), DefaultValue(10)> _
        Public Property ZIndex() As Integer
            Get
                ' Used only in the client script; Render writes no z-index on the div.
                If ViewState("ZIndex") Is Nothing Then
                    Return 10
                Else
                    Return DirectCast(ViewState("ZIndex"), Integer)
                End If
            End Get
            Set(ByVal value As Integer)
                ViewState("ZIndex") = value
            End Set
        End Property
    End Class
End Namespace
