Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI

Namespace Web.UI.BusyBox

    ''' <summary>
    ''' A hidden overlay with a title, a text and an animated image. It is shown by the client
    ''' script served from BusyBoxDotNet.axd, on the event ShowBehavior names or through
    ''' ShowFunctionCall.
    ''' </summary>
    <ToolboxData("<{0}:BusyBox runat=server></{0}:BusyBox>"), DefaultProperty("Text")> _
    Public Class BusyBox
        Inherits System.Web.UI.WebControls.WebControl

        Friend Const ImageResourcePath As String = "BusyBox.Images."
        Friend Const ScriptResourcePath As String = "BusyBox.Scripts."
        ''' <summary>
        ''' This name goes into the res query of the handler URL when the client script is
        ''' registered in OnPreRender.
        ''' </summary>
        Private Const ScriptName As String = "busybox.js"

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        ''' <summary>
        ''' ViewState gives Nothing for a key never set, so the default is returned. Setting a
        ''' property to Nothing also brings back its default. Enum values stored by the setters
        ''' unbox through CType.
        ''' </summary>
        Private Function GetValue(Of T)(ByVal key As String, ByVal defaultValue As T) As T
            Dim o As Object = ViewState(key)
            If o Is Nothing Then Return defaultValue
            Return CType(o, T)
        End Function

        <Category("Appearance"), DefaultValue("Please wait")> _
        Public Property Title() As String
            Get
                ' This default must match the DefaultValue attribute, so the designer leaves an
                ' unchanged title out of the markup.
                Return GetValue("Title", "Please wait")
            End Get
            Set(ByVal value As String)
                ViewState("Title") = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue("Processing...")> _
        Public Property Text() As String
            Get
                Return GetValue("Text", "Processing...")
            End Get
            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(LayoutStyle), "Classic")> _
        Public Property LayoutStyle() As LayoutStyle
            Get
                Return GetValue("LayoutStyle", LayoutStyle.Classic)
            End Get
            Set(ByVal value As LayoutStyle)
                ViewState("LayoutStyle") = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(ImageTemplate), "TurningCircles")> _
        Public Property ImageTemplate() As ImageTemplate
            Get
                ' Any template other than Custom names a resource: RenderImage asks the handler
                ' for the enum name plus ".gif".
                Return GetValue("ImageTemplate", ImageTemplate.TurningCircles)
            End Get
            Set(ByVal value As ImageTemplate)
                ViewState("ImageTemplate") = value
            End Set
        End Property

        ''' <summary>The image shown when ImageTemplate is Custom.</summary>
        <Category("Appearance"), DefaultValue(""), UrlProperty()> _
        Public Property CustomImageUrl() As String
            Get
                ' An empty URL is allowed only when ImageTemplate is not Custom or when
                ' LayoutStyle is TextOnly. ValidateSettings enforces this.
                Return GetValue("CustomImageUrl", String.Empty)
            End Get
            Set(ByVal value As String)
                ViewState("CustomImageUrl") = value
            End Set
        End Property

        <Category("Layout"), DefaultValue(GetType(Positioning), "Center")> _
        Public Property Position() As Positioning
            Get
                Return GetValue("Position", Positioning.Center)
            End Get
            Set(ByVal value As Positioning)
                ViewState("Position") = value
            End Set
        End Property

        ''' <summary>The edge the box docks to when Position is Dock.</summary>
        <Category("Layout"), DefaultValue(GetType(Dockings), "Auto")> _
        Public Property Dock() As Dockings
            Get
                ' Any value other than Auto requires Position = Dock, or ValidateSettings throws.
                Return GetValue("Dock", Dockings.Auto)
            End Get
            Set(ByVal value As Dockings)
                ViewState("Dock") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(ShowBehavior), "OnLeavingPage")> _
        Public Property ShowBehavior() As ShowBehavior
            Get
                ' Besides being sent to the client script, this value decides whether the box is
                ' visible in the first render.
                Return GetValue("ShowBehavior", ShowBehavior.OnLeavingPage)
            End Get
            Set(ByVal value As ShowBehavior)
                ViewState("ShowBehavior") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(Ease), "EaseOut")> _
        Public Property Ease() As Ease
            Get
                Return GetValue("Ease", Ease.EaseOut)
            End Get
            Set(ByVal value As Ease)
                ViewState("Ease") = value
            End Set
        End Property

        ''' <summary>A statement that shows this box; it does not cancel the event it runs in.</summary>
        <Browsable(False)> _
        Public ReadOnly Property ShowFunctionCall() As String
            Get
                ' The statement is built from ClientID, so it should be read once the control sits
                ' in its final place in the page. Earlier reads can give a different id.
                Return "BusyBox.Show('" & ClientID & "');"
            End Get
        End Property

        Private ReadOnly Property HandlerUrl() As String
            Get
                ' "~/" resolves against the application root, so the handler is reached the same
                ' way from pages in any folder.
                Return ResolveUrl("~/" & ResourceHttpHandler.ResourceHandlerPageName)
            End Get
        End Property

        Private Sub ValidateSettings()
            ' TextOnly renders no image, so a missing custom URL matters only for the other
            ' layouts.
            If ImageTemplate = ImageTemplate.Custom AndAlso CustomImageUrl.Length = 0 _
               AndAlso LayoutStyle <> LayoutStyle.TextOnly Then
                Throw New BusyBoxDotNetSettingsException("The property CustomImageUrl of the BusyBox '" & ID & "' cannot be empty when ImageTemplate is Custom.")
            End If
            If Dock <> Dockings.Auto AndAlso Position <> Positioning.Dock Then
                Throw New BusyBoxDotNetSettingsException("The property Dock of the BusyBox '" & ID & "' needs Position set to Dock.")
            End If
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Validation runs before any script is registered. A bad setting throws during
            ' PreRender and fails the request instead of rendering a broken box.
            ValidateSettings()
            ' The type and key are the same for every BusyBox, so a page with several boxes
            ' includes the script once.
            Page.ClientScript.RegisterClientScriptInclude(GetType(BusyBox), "BusyBoxDotNet", HandlerUrl & "?res=" & ScriptName)
            ' The startup script is keyed by ClientID, so each box is created once. Enum names are
            ' lowercased, so Position Center is sent as "center" and ShowBehavior OnLeavingPage as
            ' "onleavingpage".
            Page.ClientScript.RegisterStartupScript(GetType(BusyBox), ClientID, String.Format( _
                "BusyBox.Create('{0}','{1}','{2}','{3}','{4}');", ClientID, Position.ToString.ToLower, _
                Dock.ToString.ToLower, Ease.ToString.ToLower, ShowBehavior.ToString.ToLower), True)
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            ' The base attributes come first, so the user's own style and CssClass render
            ' alongside the fixed styles added below.
            MyBase.AddAttributesToRender(writer)
            ' Shown from the start only while the page loads with OnLoad.
            writer.AddStyleAttribute("display", If(ShowBehavior = ShowBehavior.OnLoad, "block", "none"))
            ' Fixed positioning with z-index 10000 places the box above page content that has a
            ' lower z-index.
            writer.AddStyleAttribute("position", "fixed")
            writer.AddStyleAttribute("z-index", "10000")
            ' A white background and a grey border are added only when the user set none.
            If BackColor.IsEmpty Then writer.AddStyleAttribute("background-color", "#ffffff")
            If BorderStyle = System.Web.UI.WebControls.BorderStyle.NotSet Then writer.AddStyleAttribute("border", "1px solid #808080")
            writer.AddStyleAttribute("padding", "8px")
        End Sub

        Private Sub RenderImage(ByVal writer As HtmlTextWriter)
            Dim url As String
            ' A custom URL may start with "~/", which ResolveUrl turns into a path the browser can
            ' request.
            If ImageTemplate = ImageTemplate.Custom Then
                url = ResolveUrl(CustomImageUrl)
            Else
                url = HandlerUrl & "?res=" & ImageTemplate.ToString & ".gif"
            End If
            ' The _img id lets the client script find the image. HtmlTextWriter applies queued
            ' attributes to the next begin tag, so every attribute is added before RenderBeginTag.
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_img")
            writer.AddAttribute(HtmlTextWriterAttribute.Src, url)
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, "")
            writer.AddStyleAttribute("vertical-align", "middle")
            writer.AddStyleAttribute("margin", "4px")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' The id suffix lets the client script find the title and text divs. HtmlEncode makes
        ''' markup in the value show as plain text.
        ''' </summary>
        Private Sub RenderText(ByVal writer As HtmlTextWriter, ByVal suffix As String, ByVal value As String, ByVal bold As Boolean)
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & suffix)
            If bold Then writer.AddStyleAttribute("font-weight", "bold")
            writer.RenderBeginTag(HtmlTextWriterTag.Div)
            writer.Write(HttpUtility.HtmlEncode(value))
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' ImageOnly renders no title or text, and TextOnly renders no image, so the _title, _text
        ''' and _img elements exist only in the layouts that write them.
        ''' </summary>
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Select Case LayoutStyle
                Case LayoutStyle.ImageOnly
                    RenderImage(writer)
                Case LayoutStyle.TextOnly
                    RenderText(writer, "_title", Title, True)
                    RenderText(writer, "_text", Text, False)
                Case LayoutStyle.ClassicBottomImage
                    RenderText(writer, "_title", Title, True)
                    RenderText(writer, "_text", Text, False)
                    ' The centering style is queued for the wrapper div, because it is added
                    ' before that div's RenderBeginTag and before RenderImage queues the img
                    ' attributes.
                    writer.AddStyleAttribute("text-align", "center")
                    writer.RenderBeginTag(HtmlTextWriterTag.Div)
                    RenderImage(writer)
                    writer.RenderEndTag()
                ' Classic and any other value use this branch: the title on top, then a one-row
                ' table with the image cell on the left and the text cell on the right.
                Case Else
                    RenderText(writer, "_title", Title, True)
                    writer.RenderBeginTag(HtmlTextWriterTag.Table)
                    writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    RenderImage(writer)
                    writer.RenderEndTag()
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    RenderText(writer, "_text", Text, False)
                    writer.RenderEndTag()
                    ' The end tags close tr and then table, in the reverse order of the begin
                    ' tags.
                    writer.RenderEndTag()
                    writer.RenderEndTag()
            End Select
        End Sub
    End Class
End Namespace
