' Renders a help tip: a show button inside a span, plus help content that embedded client script
' shows as a popup, a separate window or an inline div. The content is either a hidden div built
' from properties, or HTML produced by an XSLT transform of XML help content. OnPreRender detects
' the browser, copies values from a culture-matched XML config file onto properties, registers
' scripts and hooks focus and F1 handlers onto ControlToHelp. Render finds the content, validates
' and transforms it, and writes the markup. A hidden Data field posts "show" or a "true"/"false"
' answer back, which OnLoad raises as ShowHelpTip or Response; failures are reported through
' HelpException.
Imports MimeVex.Web.UI.RichHelpTipControl
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Configuration
Imports System.Drawing.Design
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Xsl

Namespace Web.UI.RichHelpTipControl

    ''' <summary>
    ''' ParseChildren(True) with PersistChildren(False) makes inner markup elements set properties
    ''' such as Links, Images and the style objects, rather than become child controls.
    ''' INamingContainer gives the children, notably the hidden Data field, client IDs prefixed with
    ''' this control's own, so the generated scripts can address each instance's field separately.
    ''' </summary>
    <ToolboxData("<{0}:RichHelpTip runat=server></{0}:RichHelpTip>"), System.Drawing.ToolboxBitmap(GetType(WebControl), "Ico.RichHelpTip.bmp"), Designer(GetType(RichHelpTipDesigner)), DefaultEvent("Response"), ParseChildren(True), PersistChildren(False)> _
    Public Class RichHelpTip
        Inherits WebControl
        Implements INamingContainer

#Region "Constructor"
        ''' <summary>
        ''' These assignments run before view-state tracking starts, so they act as per-request
        ''' defaults and are not themselves saved. They also take precedence over the getters' own
        ''' fallbacks: a new control has a 100 by 100 display and the help2 image, not the 300 by
        ''' 200 size or the image named in the getter.
        ''' </summary>
        Public Sub New()
            ImageUrl = "~/images/help2.gif"
            AutoPostBack = False
            HeightDisplay = 100
            WidthDisplay = 100
            TitleTag = HtmlTextWriterTag.H3
            ' WindowFeatures starts as a one-element array; ShowScript joins the array with commas
            ' into the features argument of every showPopup call.
            Dim values(0) As String
            values(0) = "resizable"
            WindowFeatures = values
        End Sub
#End Region

#Region "Private Variables and Methods"
        ''' <summary>
        ''' Attribute names read from each element of the selected config node; an element sets a
        ''' property only when it carries both a key and a value attribute.
        ''' </summary>
        Private Const ATT_KEY As String = "key"
        Private Const ATT_VAL As String = "value"
        ''' <summary>
        ''' File name searched for by LocateFile, from the page's folder upward, when UseConfig is
        ''' on and no config URL resolved.
        ''' </summary>
        Private Const CONFIG_FILE As String = "RichHelpTip.config"
        Private Const EVAL_PERIOD As Integer = 21
        Private Const IS_EVALUATION As Boolean = False
        Private Const SCRIPT_FILE As String = "RichHelpTip.js"
        ''' <summary>
        ''' Default help content file; Render first derives culture-specific names from it, such as
        ''' helptips.fr-CA.xml and then helptips.fr*.xml, and falls back to this name when neither
        ''' is found.
        ''' </summary>
        Private Const XML_FILE As String = "helptips.xml"

        Private Shared EXP_DATE As Date = New Date(2005, 8, 9)
        ''' <summary>
        ''' Keys identifying each event's delegate in the inherited Events list; being shared, every
        ''' instance uses the same keys and no instance field holds a delegate.
        ''' </summary>
        Private Shared ReadOnly EventResponse As New Object()
        Private Shared ReadOnly EventShowHelpTip As New Object()
        Private Shared ReadOnly EventHelpException As New Object()
        ''' <summary>
        ''' Key/value pairs read from the config file in OnPreRender; Render passes every entry to
        ''' the XSLT as a parameter of the same name. It is created whenever config applies, even if
        ''' no file is then found, in which case it stays empty; otherwise it stays Nothing.
        ''' </summary>
        Private nvc As NameValueCollection
        ''' <summary>
        ''' Reader over this render's help XML: a StreamReader on the located file or a StringReader
        ''' on XmlHelpTip. Render loads and transforms only when it is set.
        ''' </summary>
        Private xmlContent As TextReader
        Private xmlValid As XmlValidatingReader
        ''' <summary>
        ''' The RichHelpTip element whose id attribute equals this control's ID, or Nothing when the
        ''' document has none.
        ''' </summary>
        Private tipNode As XmlNode
        ''' <summary>
        ''' Holds the config document during OnPreRender and the help document during Render; in
        ''' Render it is reloaded with only the matching tip element before the transform runs.
        ''' </summary>
        Private doc As XmlDocument

        ''' <summary>
        ''' Backing fields for the lazily created style objects; each stays Nothing until its
        ''' property is first read, and SaveViewState and TrackViewState test the fields directly,
        ''' so a style never read adds nothing to view state.
        ''' </summary>
        Private _bodyStyle As Style
        Private _buttonStyle As Style
        ''' <summary>
        ''' Created during Render according to CloseButtonType, and likewise _showHelpTip according
        ''' to ShowButtonType; both are Nothing before rendering and when the type is None.
        ''' </summary>
        Private _closeButton As System.Web.UI.WebControls.WebControl
        Private _closeButtonStyle As Style
        Private _helpBody As Literal
        Private _helpImage As Image
        Private _helpText As Label
        Private _helpTitle As Label
        Private _images As HelpImageList
        Private _imageStyle As Style
        Private _links As LinkList
        Private _linkStyle As Style
        Private _noButton As LinkButton
        ''' <summary>
        ''' Hidden input whose posted value drives OnLoad: "show" asks for the tip after an
        ''' AutoPostBack, "true" or "false" carries a feedback answer. Render clears it before
        ''' writing it, so each postback carries only the newest client action.
        ''' </summary>
        Private _responseData As HtmlInputHidden
        Private _showHelpTip As System.Web.UI.WebControls.WebControl
        Private _titleStyle As Style
        Private _yesButton As LinkButton

        Private ReadOnly Property DaysLeft() As Integer
            Get
                If IsExpired Then
                    Return 0
                Else
                    Dim currDate As Date = DateTime.Now
                    currDate = currDate.AddDays(-21)
                    Dim dif As New TimeSpan(currDate.Ticks - EXP_DATE.Ticks)
                    Return -dif.Days
                End If
            End Get
        End Property

        Private ReadOnly Property IsExpired() As Boolean
            Get
                Return ((DateTime.Now.AddDays(-21) >= EXP_DATE) AndAlso (Not (IsLocalhost)))
            End Get
        End Property

        Private ReadOnly Property IsLocalhost() As Boolean
            Get
                Dim localaddress() As String
                Dim remoteaddress() As String
                localaddress = Page.Request.ServerVariables.GetValues("LOCAL_ADDR")
                remoteaddress = Page.Request.ServerVariables.GetValues("REMOTE_ADDR")

                Return (localaddress(0).Equals(remoteaddress(0)))

            End Get
        End Property

        ''' <summary>
        ''' Drops the references to the reader, the tip node and the document from the last load or
        ''' transform. Render calls it after a load failure, a missing tip node, a missing XSL file
        ''' and a finished transform; after it doc is Nothing, so nothing later in that pass may use
        ''' doc.
        ''' </summary>
        Private Sub CleanUpResource()
            tipNode = Nothing
            xmlContent = Nothing
            doc = Nothing
            GC.Collect()

        End Sub
        ''' <summary>
        ''' Turns a Style object into inline CSS text by applying it to a throwaway Label, rendering
        ''' the label to a string and cutting out its style attribute value. Example: ForeColor Red
        ''' with Bold renders roughly as &lt;span
        ''' style="color:Red;font-weight:bold;"&gt;&lt;/span&gt;; starting six characters past
        ''' "style" skips style=, stopping at the first '&gt;' takes the quoted value, and removing
        ''' the quotes leaves color:Red;font-weight:bold;. A style with no settings renders no style
        ''' attribute, so the result is String.Empty.
        ''' </summary>
        Friend Function ConvertStyle(ByVal sourceStyle As Style) As String
            Dim tmpLabel As New Label
            Dim strOut As String
            tmpLabel.ApplyStyle(sourceStyle)
            Dim sw As New StringWriter
            Dim htmlOut As New HtmlTextWriter(sw)
            tmpLabel.RenderControl(htmlOut)
            strOut = sw.ToString()
            Dim sstyle As String = String.Empty
            If strOut.IndexOf("style") <> -1 Then
                sstyle = strOut.Substring(strOut.IndexOf("style") + 6, strOut.IndexOf(">") - strOut.IndexOf("style") - 6).Replace("""", "")
            End If
            Return sstyle
        End Function

        ''' <summary>
        ''' Builds the fixed children for this instance; OnInit, Text, TextStyle and the Controls
        ''' override all go through EnsureChildControls, so these fields exist before any of them is
        ''' used. The fixed IDs give stable client IDs inside this naming container, and clearing
        ''' first keeps a repeated call from adding duplicates.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            MyBase.CreateChildControls()
            _responseData = New HtmlInputHidden()
            _responseData.ID = "Data"
            _helpTitle = New Label()
            _helpBody = New Literal()
            _helpBody.ID = "Content"
            _helpText = New Label()
            _helpText.ID = "Text"
            _helpImage = New Image()
            _helpImage.ID = "Image"
            _yesButton = New LinkButton
            _yesButton.ID = "Yes"
            _noButton = New LinkButton
            _noButton.ID = "No"
            Controls.Add(_responseData)
            Controls.Add(_helpTitle)
            Controls.Add(_helpBody)
            Controls.Add(_helpText)
            Controls.Add(_helpImage)
            Controls.Add(_yesButton)
            Controls.Add(_noButton)
        End Sub

        ''' <summary>
        ''' Depth-first search of c's subtree for the first control whose server ID equals
        ''' controlId. It descends into every child, other naming containers included, so two
        ''' controls with the same ID in different containers resolve to whichever comes first in
        ''' tree order. Returns Nothing when there is no match.
        ''' </summary>
        Private Function FindHelpControl(ByVal c As Control, ByVal controlId As String) As Control
            Dim result As Control = Nothing
            For Each ctl As Control In c.Controls
                If ctl.ID = controlId Then
                    Return ctl
                Else
                    If ctl.HasControls Then
                        result = FindHelpControl(ctl, controlId)
                        If Not result Is Nothing Then
                            Return result
                        End If
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns the whole text of the embedded schema that Render also uses for validation. If
        ''' the resource name is not in the assembly, GetManifestResourceStream yields Nothing and
        ''' the StreamReader constructor throws ArgumentNullException.
        ''' </summary>
        Public Function HelpTipSchema() As String
            Dim xsdStream As Stream = Me.GetType.Assembly.GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpTip.xsd")
            Dim StreamRead As New StreamReader(xsdStream)
            Dim strContents As String
            strContents = StreamRead.ReadToEnd()
            Return strContents

        End Function

        ''' <summary>
        ''' Returns the text of an embedded XSLT resource in the same way as HelpTipSchema; the
        ''' result is not used anywhere else in this class.
        ''' </summary>
        Public Function HelpTipsXsl() As String
            Dim xsdStream As Stream = Me.GetType.Assembly. _
                GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpEditGetTips.xslt")
            Dim StreamRead As New StreamReader(xsdStream)
            Dim strContents As String
            strContents = StreamRead.ReadToEnd()
            Return strContents

        End Function

        ''' <summary>
        ''' Same pattern for a second embedded XSLT resource, differing from HelpTipsXsl only in the
        ''' resource name.
        ''' </summary>
        Public Function HelpTipXsl() As String
            Dim xsdStream As Stream = Me.GetType.Assembly. _
                GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpEditGetTip.xslt")
            Dim StreamRead As New StreamReader(xsdStream)
            Dim strContents As String
            strContents = StreamRead.ReadToEnd()
            Return strContents

        End Function

        ''' <summary>
        ''' Restores the nine-slot array built by SaveViewState, whose order must match exactly:
        ''' base state, TitleStyle, BodyStyle, ButtonStyle, LinkStyle, ImageStyle, Links, Images,
        ''' CloseButtonStyle. Any other length is rejected with RichHelpTipException, so adding a
        ''' slot means changing SaveViewState, this method and the length check together.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim baseState As Object = Nothing
            Dim state As Object() = Nothing

            ' Load the current state
            If Not savedState Is Nothing Then
                state = DirectCast(savedState, Object())
                If state.Length <> 9 Then
                    Throw New RichHelpTipException("Invalid view state.", Page)
                End If
                baseState = state(0)
            Else
                ' SaveViewState returns Nothing when every slot was empty, so a null here means
                ' none of this control's own state was saved; the base class still receives its
                ' call.
                MyBase.LoadViewState(Nothing)
                Return
            End If

            ' Load the base state
            MyBase.LoadViewState(baseState)

            If Not state(1) Is Nothing Then
                ' Going through the public style properties creates each Style on demand and
                ' starts its tracking, so a slot saved on the previous request always has an
                ' object to load into.
                DirectCast(TitleStyle, IStateManager).LoadViewState(state(1))
            End If
            If Not state(2) Is Nothing Then
                DirectCast(BodyStyle, IStateManager).LoadViewState(state(2))
            End If
            If Not state(3) Is Nothing Then
                DirectCast(ButtonStyle, IStateManager).LoadViewState(state(3))
            End If
            If Not state(4) Is Nothing Then
                DirectCast(LinkStyle, IStateManager).LoadViewState(state(4))
            End If
            If Not state(5) Is Nothing Then
                DirectCast(ImageStyle, IStateManager).LoadViewState(state(5))
            End If
            If Not state(6) Is Nothing Then
                Links.LoadViewState(state(6))
            End If
            If Not state(7) Is Nothing Then
                Images.LoadViewState(state(7))

            End If

            If Not state(8) Is Nothing Then
                DirectCast(CloseButtonStyle, IStateManager).LoadViewState(state(8))
            End If

        End Sub

        ''' <summary>
        ''' Looks for fileName in the requested page's physical folder and then in each parent
        ''' folder up to the root, returning the first match's full path or String.Empty. Example:
        ''' with the page in \site\app\sub and the file only in \site\app, sub yields nothing, app
        ''' is checked next and its match is returned. GetFiles takes a search pattern, so a name
        ''' containing * acts as a wildcard and the first entry GetFiles returns wins. Errors such
        ''' as denied folder access are reported through HelpException and give String.Empty.
        ''' </summary>
        Friend Function LocateFile(ByVal fileName As String) As String
            Try
                Dim pageFile As New FileInfo(Page.Request.PhysicalPath)
                Dim dirRoot As DirectoryInfo = pageFile.Directory
                Dim files() As FileInfo = Nothing
                Dim filePath As String = ""
                ' filePath becomes non-empty only when a match is found; reaching the root without
                ' one leaves through the Return inside the loop.
                While filePath = ""
                    files = dirRoot.GetFiles(fileName)
                    If files.Length = 0 Then
                        If Not dirRoot.Parent Is Nothing Then
                            dirRoot = dirRoot.Parent
                        Else
                            Return String.Empty
                        End If
                    Else
                        filePath = files(0).FullName
                    End If
                End While
                Return (filePath)
            Catch ex As Exception
                OnHelpException(New RichHelpTipExceptionEventArgs("Could not access file - " & fileName & ". " & ex.Message))
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Stored in the Events list under EventHelpException. Handlers receive every error the
        ''' control reports; with no handler attached those reports are dropped and processing
        ''' simply continues.
        ''' </summary>
        <CategoryAttribute("Action"), DescriptionAttribute("Raised when a RichHelpTipException is thrown.")> _
        Public Custom Event HelpException As HelpExceptionEventHandler
            AddHandler(ByVal value As HelpExceptionEventHandler)
                Events.AddHandler(EventHelpException, value)
            End AddHandler
            RemoveHandler(ByVal value As HelpExceptionEventHandler)
                Events.RemoveHandler(EventHelpException, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As RichHelpTipExceptionEventArgs)
                Dim handler As HelpExceptionEventHandler = CType(Events.Item(EventHelpException), HelpExceptionEventHandler)
                If Not handler Is Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Invokes the HelpException handlers directly with Me as sender. It does not stop anything
        ''' by itself, so each caller decides afterwards whether to return or carry on.
        ''' </summary>
        Private Sub OnHelpException(ByVal helpEx As RichHelpTipExceptionEventArgs)
            Dim handler As HelpExceptionEventHandler = CType(Events.Item(EventHelpException), HelpExceptionEventHandler)
            If Not handler Is Nothing Then
                handler(Me, helpEx)
            End If
        End Sub

        ''' <summary>
        ''' Builds the child controls at Init so the hidden Data field is already in the tree when
        ''' the page restores posted form values; OnLoad then reads the value posted for it.
        ''' </summary>
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            EnsureChildControls()
        End Sub

        ''' <summary>
        ''' Raised from OnLoad when a feedback answer is posted back; the handler is stored in the
        ''' Events list under EventResponse.
        ''' </summary>
        <CategoryAttribute("Action"), DescriptionAttribute("Raised when the responds with feedback.")> _
        Public Custom Event Response As ResponseEventHandler
            AddHandler(ByVal value As ResponseEventHandler)
                Events.AddHandler(EventResponse, value)
            End AddHandler
            RemoveHandler(ByVal value As ResponseEventHandler)
                Events.RemoveHandler(EventResponse, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ResponseEventArgs)
                Dim handler As ResponseEventHandler = CType(Events.Item(EventResponse), ResponseEventHandler)
                If Not handler Is Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' On postback, interprets the Data field: "show" means the show button asked for the tip
        ''' with AutoPostBack on, and any other non-empty value is a feedback answer. Example: a
        ''' posted "false" becomes ResponseEventArgs(False) passed to the Response handlers; text
        ''' other than true or false makes Boolean.Parse throw.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Page.IsPostBack Then
                'A response is either an Exception or feedback (HOWEVER I MUST SUBMIT A RESPONSE THROUGH POST WHEN THE IMAGEBUTTON IS CLICKED., DEFAULT IMAGE BUTTON SUBMITS THROUGH LOAD (GRR)).
                Dim responseValue As String
                responseValue = _responseData.Value
                If responseValue <> String.Empty AndAlso responseValue <> "show" Then
                    'Must be a response
                    Dim handler As ResponseEventHandler = CType(Events.Item(EventResponse), ResponseEventHandler)
                    ' The answer is parsed only when a Response handler is attached, so without
                    ' one the posted value is ignored.
                    If Not handler Is Nothing Then
                        Dim args As New ResponseEventArgs(Boolean.Parse(responseValue))
                        handler(Me, args)
                        Return
                    End If
                Else
                    'Must be from Autopostback
                    If responseValue = "show" Then
                        ' OnShowHelpTip registers a startup script that opens the tip once the
                        ' postback response loads, then raises ShowHelpTip.
                        OnShowHelpTip(e)
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Prepares what Render and the client script need, in this order: choose the culture,
        ''' detect the browser on the first request, decide whether content comes from an XML file,
        ''' apply the config file, downgrade Popup for other browsers, then register scripts and
        ''' hooks. The config step must run before the later steps because it can change
        ''' HelpDisplayType, AutoPostBack, ControlToHelp and other properties they read.
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            'Use this method on initial postback to add javascript file and set values
            Dim cultureLoad As CultureInfo = Culture
            If UseBrowserCulture = True Then
                'Reset default page culture if browsers user language flag is set.
                Dim userLanguage As String
                ' UserLanguages(0) is the browser's first-listed language; a tag that CultureInfo
                ' cannot parse throws ArgumentException and the control's Culture is kept.
                userLanguage = If(Page.Request.UserLanguages Is Nothing, Nothing, Page.Request.UserLanguages(0))
                If (Not userLanguage Is Nothing) Then
                    Try
                        CultureUser = New CultureInfo(userLanguage)
                        cultureLoad = CultureUser
                    Catch ae As System.ArgumentException
                        cultureLoad = Culture
                    End Try
                End If
            End If

            ' Detection runs only on the first request; RequestBrowserType is stored in view state
            ' and reused on postbacks. A browser type matching none of the tested names leaves it
            ' unset, and its getter then answers BrowserType.IE.
            If Not Page.IsPostBack Then
                'Must be done the first time only on the page
                If Page.Request.Browser.Type.IndexOf("IE") <> -1 Then
                    Try
                        'Currently not supporting backlevel browsers
                        If Double.Parse(Page.Request.Browser.Version, CultureInfo.InvariantCulture) >= 5.5 Then
                            RequestBrowserType = BrowserType.IE
                        Else
                            RequestBrowserType = BrowserType.IEdownlevel
                        End If
                    Catch ex As Exception
                        RequestBrowserType = BrowserType.IEdownlevel
                    End Try

                ElseIf Page.Request.Browser.Type.IndexOf("Firefox") <> -1 _
                        OrElse Page.Request.Browser.Type.IndexOf("Netscape") <> -1 _
                        OrElse Page.Request.Browser.Type.IndexOf("Mozilla") <> -1 Then
                    RequestBrowserType = BrowserType.Netscape
                ElseIf Page.Request.Browser.Type.IndexOf("Opera") <> -1 Then
                    RequestBrowserType = BrowserType.Opera
                ElseIf Page.Request.Browser.Type.IndexOf("Unknown") <> -1 Then
                    RequestBrowserType = BrowserType.Unknown
                End If

            End If

            'Set XmlFile flag
            If HelpTipHtml = String.Empty AndAlso Text = String.Empty AndAlso XmlHelpTip = String.Empty Then
                ' UseXmlFile is on only when no content was given through HelpTipHtml, Text or
                ' XmlHelpTip, so Render then searches for an XML help file; Render may also switch
                ' it on when an XmlFileUrl resolves.
                UseXmlFile = True
            Else
                UseXmlFile = False
            End If
            'Set config values
            Dim configFilePath As String = String.Empty
            ' ConfigFileUrl on the control takes priority over the ConfigFileUrl appSetting. A URL
            ' that maps to no existing file is reported and treated as absent, which can still
            ' lead to the folder search below while UseConfig is on.
            If ConfigFileUrl <> String.Empty Then
                If File.Exists(Page.MapPath(ConfigFileUrl)) Then
                    configFilePath = Page.MapPath(ConfigFileUrl)
                Else
                    OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", ConfigFileUrl, "doesn't exist at the specified Url.")))
                End If
            Else
                Dim webConfigFileUrl As String = String.Empty
                webConfigFileUrl = ConfigurationSettings.AppSettings("ConfigFileUrl")
                If webConfigFileUrl IsNot Nothing AndAlso webConfigFileUrl <> String.Empty Then
                    If File.Exists(Page.MapPath(webConfigFileUrl)) Then
                        configFilePath = Page.MapPath(webConfigFileUrl)
                    Else
                        OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", webConfigFileUrl, "doesn't exist at the specified Url.")))
                    End If
                End If
            End If
            ' Config applies when UseConfig is on, as it is by default, or when a config path
            ' resolved. A resolved path switches UseConfig on, which also stops Render from
            ' passing the CSS string properties as XSLT parameters itself.
            If UseConfig OrElse configFilePath <> String.Empty Then
                nvc = New NameValueCollection
                'Locate config file
                Dim configFile As String = configFilePath

                If configFile <> String.Empty AndAlso UseConfig = False Then
                    UseConfig = True
                End If
                If configFile = String.Empty Then
                    ' Without an explicit path the file named by CONFIG_FILE is searched for
                    ' upward from the page's folder; not finding it is only reported, and no
                    ' property is changed.
                    configFile = LocateFile(CONFIG_FILE)
                    If configFile = String.Empty Then
                        OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", CONFIG_FILE, "can't be located in the folder hierarchy")))
                    End If
                End If
                If configFile <> String.Empty Then
                    'Set config elements and attributes
                    doc = New XmlDocument()
                    ' A null XmlResolver keeps the document from fetching external DTDs or
                    ' entities while it loads.
                    doc.XmlResolver = Nothing
                    doc.Load(configFile)
                    'Get Culture node
                    Dim xmlNodeC As XmlNode = Nothing
                    ' Culture node choice falls back in three steps. Example for fr-CA: first a
                    ' culture element named exactly fr-CA, then one whose name starts with the two
                    ' letters fr, such as fr-FR, then the first culture element of any name.
                    xmlNodeC = doc.SelectSingleNode("//culture[@name='" + cultureLoad.Name + "']")
                    If xmlNodeC Is Nothing Then 'Look for same language
                        xmlNodeC = doc.SelectSingleNode("//culture[substring(@name,1,2)='" + cultureLoad.TwoLetterISOLanguageName + "']")
                    End If
                    If xmlNodeC Is Nothing Then 'Take first culture found
                        xmlNodeC = doc.SelectSingleNode("//culture")
                    End If

                    'Get general node
                    Dim xmlNodeG As XmlNode = Nothing
                    ' AppendChild moves the general element inside the chosen culture element, so
                    ' its entries are read after the culture's own, and a key present in both ends
                    ' with the general value because that is applied last. With no culture element
                    ' the general element is read alone.
                    xmlNodeG = doc.SelectSingleNode("//general")
                    If Not xmlNodeG Is Nothing Then
                        If xmlNodeC Is Nothing Then
                            xmlNodeC = xmlNodeG
                        Else
                            xmlNodeC.AppendChild(xmlNodeG)
                        End If
                    End If
                    Dim tp As Type = Me.GetType
                    'Get All attributes
                    Dim configContent As XmlTextReader = New XmlTextReader(xmlNodeC.OuterXml, XmlNodeType.Document, Nothing)

                    'Set config property values if they exist
                    While configContent.Read()
                        ' Reading the node's OuterXml as a fresh document visits every element in
                        ' document order; only the elements carrying both attributes are acted on.
                        If configContent.NodeType = XmlNodeType.Element Then
                            Dim key As String = String.Empty
                            key = configContent.GetAttribute(ATT_KEY)
                            Dim val As String = String.Empty
                            val = configContent.GetAttribute(ATT_VAL)
                            ' GetAttribute returns Nothing for a missing attribute, so an element
                            ' without key or value is skipped entirely.
                            If Not key Is Nothing AndAlso Not val Is Nothing Then
                                Dim tmpVal As Object = Nothing
                                ' key must match the name of a public property of this control's
                                ' type; keys naming no property are neither applied nor saved into
                                ' nvc.
                                If tp.GetProperty(key) IsNot Nothing Then
                                    Try
                                        ' The conversion is chosen by the property's type.
                                        ' Example: WindowFeatures "resizable,scrollbars" is an
                                        ' array and becomes {"resizable","scrollbars"};
                                        ' HeightDisplay "250px" is a non-primitive value type and
                                        ' goes through Unit.Parse; AutoPostBack "true" is
                                        ' primitive and goes through Boolean.Parse; a string
                                        ' property takes the text as it stands. An enum name is
                                        ' parsed case-insensitively and replaced by its canonical
                                        ' spelling.
                                        If tp.GetProperty(key).PropertyType.IsEnum Then
                                            val = [Enum].Parse(tp.GetProperty(key).PropertyType, val, True).ToString
                                        ElseIf tp.GetProperty(key).PropertyType.IsPrimitive Then
                                            tmpVal = Boolean.Parse(val)
                                        ElseIf tp.GetProperty(key).PropertyType.IsArray Then
                                            tmpVal = val.Split(",".ToCharArray)
                                        ElseIf tp.GetProperty(key).PropertyType.IsValueType Then
                                            tmpVal = Unit.Parse(val)
                                        Else
                                            tmpVal = val
                                        End If
                                        If tmpVal IsNot Nothing Then
                                            tp.GetProperty(key).SetValue(Me, tmpVal, Nothing)
                                        End If
                                    Catch ae As ArgumentException
                                        ' Only ArgumentException is caught here, for example from
                                        ' Enum.Parse with an unknown name or from SetValue with a
                                        ' value of the wrong type; the value is reported and still
                                        ' stored in nvc afterwards.
                                        OnHelpException(New RichHelpTipExceptionEventArgs(val + " for property " + key + " set in RichHelpTip.config is not valid. " + ae.Message))
                                    End Try
                                    'Save config into nvc
                                    nvc.Item(key) = val
                                End If
                            End If
                        End If
                    End While
                End If


            End If
            ' Popup display is kept only for requests classified as BrowserType.IE; every other
            ' type, IEdownlevel included, switches to the inline Div mode. This runs after the
            ' config step, so a Popup set in the config file is switched as well.
            If RequestBrowserType <> BrowserType.IE AndAlso HelpDisplayType = DisplayMode.Popup Then
                'Popup not supported by the non IE browser therefore use DIV element instead.
                HelpDisplayType = DisplayMode.Div
            End If


            'Set control location javascript so each time on the page it exists.
            If AutoPostBack = False OrElse _responseData.Value = "show" Then
                ' With AutoPostBack on, the enclosing check registers scripts and hooks only on
                ' the postback whose Data field still holds "show". For this browser type with
                ' inline content, the display type and size are published as global script
                ' variables named from ClientID, such as tip1displayType.
                If RequestBrowserType = BrowserType.Opera AndAlso Not UseXmlFile Then
                    Dim strScript As New StringBuilder
                    strScript.Append("var " & Me.ClientID & "displayType = '" & HelpDisplayType.ToString() & "';")
                    strScript.Append("var " & Me.ClientID & "displayWidth = '" & WidthDisplay.ToString & "';")
                    strScript.Append("var " & Me.ClientID & "displayHeight = '" & HeightDisplay.ToString & "';")
                    ' Keyed by this control's ID, so each tip on the page registers its own
                    ' variable block.
                    Page.RegisterClientScriptBlock(Me.ID & "vars", _
                                                       "<script language='javascript'>" & strScript.ToString() & "</script>")
                End If
                'Must be done the first time on the page
                Dim strScript2 As String = String.Empty
                'Add second line to open and set location
                Dim scriptStream As Stream = Me.GetType.Assembly.GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpTip.js")
                ' The embedded script supplies the showPopup function every generated handler
                ' calls; registering it under the fixed key FirstScript means several tips on one
                ' page share a single copy.
                Dim sr As New StreamReader(scriptStream)
                Dim strB As New StringBuilder
                strB.Append("<script language='javascript' type='text/javascript'>")
                strB.Append(sr.ReadToEnd())
                strB.Append("</script>")
                strScript2 = strB.ToString()
                Page.RegisterClientScriptBlock("FirstScript", strScript2)
                'This is set where the event handlers are added for the control to help.
                If ControlToHelp <> String.Empty Then
                    ' ControlToHelp is looked up by server ID anywhere on the page. Handlers go
                    ' into the target's rendered attributes and are removed when a feature is off,
                    ' since attributes added on an earlier request are kept in that control's view
                    ' state.
                    Dim ctl As Control = Me.FindHelpControl(Page, ControlToHelp)
                    If Not ctl Is Nothing Then
                        If TypeOf ctl Is System.Web.UI.WebControls.WebControl Then
                            If AutoDisplayEnabled Then
                                ' Gaining focus shows the tip with event "focus"; losing it passes
                                ' "blur", through onfocusout for the IE types and onblur for the
                                ' others.
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Add("onfocus", "return (" + ShowScript("focus") + ");")
                                If RequestBrowserType = BrowserType.IE OrElse RequestBrowserType = BrowserType.IEdownlevel Then
                                    DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Add("onfocusout", "return (" + ShowScript("blur") + ");")
                                Else
                                    DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Add("onblur", "return (" + ShowScript("blur") + ");")
                                End If
                            Else
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Remove("onfocus")
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Remove("onfocusout")
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Remove("onblur")
                            End If
                            ' F1 help: the IE types raise onhelp themselves, while other browsers
                            ' get an onkeydown filter on key code 112, the F1 key.
                            If F1KeyDisplay Then
                                If RequestBrowserType = BrowserType.IE OrElse RequestBrowserType = BrowserType.IEdownlevel Then
                                    DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Add("onhelp", "return (" + ShowScript("show") + ");")
                                Else
                                    DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Add("onkeydown", "if (event.keyCode == 112) {return (" + ShowScript("show") + ");}")
                                End If
                            Else
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Remove("onhelp")
                                DirectCast(ctl, System.Web.UI.WebControls.WebControl).Attributes.Remove("onkeydown")
                            End If
                        ElseIf TypeOf ctl Is HtmlControl Then
                            ' HtmlControl targets get the same wiring through their own Attributes
                            ' collection; a found control of any other type gets no handlers and
                            ' no report.
                            If AutoDisplayEnabled Then
                                DirectCast(ctl, HtmlControl).Attributes.Add("onfocus", "return (" + ShowScript("focus") + ");")
                                If RequestBrowserType = BrowserType.IE OrElse RequestBrowserType = BrowserType.IEdownlevel Then
                                    DirectCast(ctl, HtmlControl).Attributes.Add("onfocusout", "return (" + ShowScript("blur") + ");")
                                Else
                                    DirectCast(ctl, HtmlControl).Attributes.Add("onblur", "return (" + ShowScript("blur") + ");")
                                End If
                            Else
                                DirectCast(ctl, HtmlControl).Attributes.Remove("onfocus")
                                DirectCast(ctl, HtmlControl).Attributes.Remove("onfocusout")
                                DirectCast(ctl, HtmlControl).Attributes.Remove("onblur")
                            End If
                            If F1KeyDisplay Then
                                If RequestBrowserType = BrowserType.IE OrElse RequestBrowserType = BrowserType.IEdownlevel Then
                                    DirectCast(ctl, HtmlControl).Attributes.Add("onhelp", "return (" + ShowScript("show") + ");")
                                Else
                                    DirectCast(ctl, HtmlControl).Attributes.Add("onkeydown", "if (event.keyCode == 112) {return (" + ShowScript("show") + ");}")
                                End If
                            Else
                                DirectCast(ctl, HtmlControl).Attributes.Remove("onhelp")
                                DirectCast(ctl, HtmlControl).Attributes.Remove("onkeydown")
                            End If
                        End If
                    Else
                        OnHelpException(New RichHelpTipExceptionEventArgs("The control " + ControlToHelp + " can't be found on the page."))
                    End If
                End If
                ' The stylesheet is injected by script only when CssSheetUrl maps to an existing
                ' file: createStyleSheet where the browser has it, otherwise a link element
                ' appended to the document element's first child. Using the URL as the
                ' registration key adds each sheet once per page however many tips share it.
                If File.Exists(Page.MapPath(CssSheetUrl)) Then
                    Dim strScript3 As New StringBuilder()
                    strScript3.Append("<script language='javascript' type='text/javascript'>")
                    strScript3.Append("if (document.createStyleSheet)")
                    strScript3.Append("document.createStyleSheet('" + CssSheetUrl + "');")
                    strScript3.Append("else{")
                    strScript3.Append("newSS = document.createElement('link');")
                    strScript3.Append("newSS.rel = 'stylesheet';")
                    strScript3.Append("newSS.type = 'text/css';")
                    strScript3.Append("newSS.href ='" + CssSheetUrl + "';")
                    strScript3.Append("document.documentElement.childNodes[0].appendChild(newSS);}")
                    strScript3.Append("</script>")
                    Page.RegisterStartupScript(CssSheetUrl, strScript3.ToString())
                End If
            End If
        End Sub

        'Note if ascx, Postback event must be handled by calling page, an event handler must be provided in master 
        ''' <summary>
        ''' Raised when the Show Help Button is clicked.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Action"), DescriptionAttribute("Raised when the show help tip button is clicked.")> _
        Public Custom Event ShowHelpTip As EventHandler
            AddHandler(ByVal value As EventHandler)
                ' ShowHelpTip is raised from OnShowHelpTip during OnLoad of the show postback,
                ' after the startup script has been registered.
                Events.AddHandler(EventShowHelpTip, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Events.RemoveHandler(EventShowHelpTip, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(Events.Item(EventShowHelpTip), EventHandler)
                If Not handler Is Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        Private Sub OnShowHelpTip(ByVal e As EventArgs)

            ' The startup script calls showPopup with event "show", so the tip opens as soon as
            ' the postback response loads; the handlers then receive the Load event's arguments.
            Page.RegisterStartupScript("StartUp", "<script language='javascript' type='text/javascript'>" + ShowScript("show") + ";</script>")
            Dim handler As EventHandler = CType(Events.Item(EventShowHelpTip), EventHandler)
            If Not handler Is Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Writes, in order: a span holding the show button, then the help content (only with
        ''' AutoPostBack off or on the postback that asked for it), then the emptied Data field. XML
        ''' content is written as the transform produced it; otherwise a hidden div with the
        ''' _Content suffix is built here for the client script to reveal.
        ''' VerifyRenderingInServerForm at the end requires the control to sit inside a server form.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' The control's own attributes are queued first, so the outer span rendered below
            ' carries this control's ID and style.
            AddAttributesToRender(writer)
            ' The show button is built on every render and added to Controls only now, so it does
            ' not exist when postback events are processed; its clicks reach the server only
            ' through the Data field and OnLoad.
            Select Case ShowButtonType
                Case ButtonType.Button
                    _showHelpTip = New Button()
                    _showHelpTip.ID = "show"
                    DirectCast(_showHelpTip, Button).Text = ShowButtonText
                    DirectCast(_showHelpTip, Button).CausesValidation = CausesValidation
                    Controls.Add(_showHelpTip)
                Case ButtonType.Link
                    _showHelpTip = New LinkButton()
                    _showHelpTip.ID = "show"
                    DirectCast(_showHelpTip, LinkButton).Text = ShowButtonText
                    DirectCast(_showHelpTip, LinkButton).CausesValidation = CausesValidation
                    Controls.Add(_showHelpTip)
                Case ButtonType.Image
                    _showHelpTip = New ImageButton()
                    _showHelpTip.ID = "show"
                    ' With an empty ImageUrl the image button gets neither an image nor a tooltip.
                    If ImageUrl <> String.Empty Then
                        DirectCast(_showHelpTip, ImageButton).ImageUrl = ImageUrl
                        DirectCast(_showHelpTip, ImageButton).ToolTip = ShowButtonText

                    End If
                    DirectCast(_showHelpTip, ImageButton).CausesValidation = CausesValidation
                    Controls.Add(_showHelpTip)

            End Select
            writer.RenderBeginTag(HtmlTextWriterTag.Span)

            ' None renders no show button; _showHelpTip stays Nothing and is not touched.
            If ShowButtonType <> ButtonType.None Then
                'Add event handlers here....could probably added in precender, as only added once
                If AutoPostBack = False Then
                    ' Client-only mode: DisplayEvent's member name, onclick or onmouseover,
                    ' becomes the attribute name, and showPopup's return value decides whether the
                    ' button's default action still runs.
                    _showHelpTip.Attributes.Add(DisplayEvent.ToString, "return (" + ShowScript("show") + ");")
                    If DisplayEvent = DisplayEventType.onmouseover Then
                        ' With mouseover display a click must do nothing, so onclick returns false
                        ' and suppresses the button's own submit or navigation.
                        _showHelpTip.Attributes.Add("onclick", "return false;")
                        If MouseOutClose = True Then
                            _showHelpTip.Attributes.Add("onmouseout", "return (" + ShowScript("blur") + ");")
                        End If
                    End If
                Else
                    If DisplayEvent = DisplayEventType.onclick Then
                        ' AutoPostBack with onclick: the script only marks the Data field with
                        ' "show" and lets the button's normal submit post the page, where OnLoad
                        ' reads the mark.
                        _showHelpTip.Attributes.Add(DisplayEvent.ToString, "document.getElementById('" & _responseData.ClientID & "').value = 'show';")
                    Else
                        ' Mouseover with AutoPostBack submits the form by script, but only while
                        ' the content div is hidden and the client global popup is null. Before
                        ' the first show the div is absent, so the lookup throws and the catch
                        ' submits instead.
                        _showHelpTip.Attributes.Add(DisplayEvent.ToString, "document.getElementById('" & _responseData.ClientID & "').value = 'show';try{if(document.getElementById('" & Me.ClientID & "_Content').style.display=='none'){if(popup==null)document.forms[0].submit()}}catch(e){document.forms[0].submit();}")

                        _showHelpTip.Attributes.Add("onclick", "return false;")
                        If MouseOutClose = True Then
                            _showHelpTip.Attributes.Add("onmouseout", "return (" + ShowScript("blur") + ");")
                        End If
                    End If
                End If
                'SetStyle
                If ShowButtonCssStyle <> String.Empty Then
                    ' ShowButtonCssStyle text wins over the ButtonStyle object; only one of the
                    ' two is applied.
                    _showHelpTip.Attributes.Add("style", ShowButtonCssStyle)
                ElseIf Not _buttonStyle Is Nothing Then
                    _showHelpTip.ApplyStyle(_buttonStyle)
                End If
                'Assign classname
                If ShowButtonCssClass <> String.Empty Then
                    _showHelpTip.CssClass = ShowButtonCssClass
                End If
                'Render ImageButton
                _showHelpTip.RenderControl(writer)
            End If
            writer.RenderEndTag()

            ' On the first request of an AutoPostBack tip this block is skipped, so only the
            ' button and the Data field are written.
            If AutoPostBack = False OrElse _responseData.Value = "show" Then
                'Invoked from either javascript or server code
                Dim xmlFileToLoad As String = String.Empty
                ' XmlFileUrl on the control takes priority over the XmlFileUrl appSetting; a URL
                ' with no file behind it is reported and treated as absent.
                If XmlFileUrl <> String.Empty Then
                    'Url of Xml file is defined as  attribute or webconfig value
                    If File.Exists(Page.MapPath(XmlFileUrl)) Then
                        xmlFileToLoad = Page.MapPath(XmlFileUrl)
                    Else
                        OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", XmlFileUrl, "doesn't exist at the specified Url.")))
                    End If
                Else
                    'See if a value is set in the web config for url
                    Dim webXmlFileUrl As String = ConfigurationSettings.AppSettings("XmlFileUrl")
                    If Not webXmlFileUrl Is Nothing AndAlso webXmlFileUrl <> String.Empty Then
                        If File.Exists(Page.MapPath(webXmlFileUrl)) Then
                            xmlFileToLoad = Page.MapPath(webXmlFileUrl)
                        Else
                            OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", webXmlFileUrl, "doesn't exist at the specified Url.")))
                        End If
                    End If
                End If
                ' A resolved XML file path is used as is and turns UseXmlFile on; otherwise, when
                ' no inline content was given, a culture-specific file is searched for. The
                ' XmlHelpTip string is read only when neither applies.
                If UseXmlFile OrElse xmlFileToLoad <> String.Empty Then
                    Dim xmlLoadFilePath As String = String.Empty
                    'Do once for all help tips on UseXmlFile Login
                    If xmlFileToLoad <> String.Empty Then
                        'FileUrl is set so value of UseXmlFile = True
                        xmlLoadFilePath = xmlFileToLoad
                        If UseXmlFile = False Then
                            UseXmlFile = True
                        End If
                    ElseIf UseBrowserCulture = True AndAlso Culture IsNot CultureUser Then
                        'First try complete culture name
                        Dim fi As New FileInfo(XML_FILE)
                        Dim xmlFileCulture As String = String.Empty
                        ' TrimEnd removes any trailing run of the characters '.', 'x', 'm' and 'l'
                        ' rather than the suffix as a unit; for helptips.xml it stops at the 's'.
                        ' Example with CultureUser fr-CA: helptips + "." + fr-CA + .xml gives
                        ' helptips.fr-CA.xml.
                        xmlFileCulture = fi.Name.TrimEnd(fi.Extension.ToCharArray) & "." & CultureUser.Name & fi.Extension
                        xmlLoadFilePath = LocateFile(xmlFileCulture)
                        If xmlLoadFilePath = String.Empty Then
                            'Try 2 letter ISO782 Name
                            xmlFileCulture = fi.Name.TrimEnd(fi.Extension.ToCharArray) & "." & CultureUser.TwoLetterISOLanguageName & "*" & fi.Extension
                            ' The wildcard form, for example helptips.fr*.xml, matches names such
                            ' as helptips.fr.xml or helptips.fr-FR.xml; LocateFile takes the first
                            ' match in the nearest folder that has one.
                            xmlLoadFilePath = LocateFile(xmlFileCulture)
                        End If
                        If xmlLoadFilePath = String.Empty Then
                            'Try the default filename
                            xmlLoadFilePath = LocateFile(XML_FILE)
                        End If
                    Else
                        xmlLoadFilePath = LocateFile(XML_FILE)
                    End If
                    If xmlLoadFilePath = String.Empty Then
                        ' The report names the default file even when culture-specific names were
                        ' tried before it.
                        OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2}", "The file", XML_FILE, "can't be located in the folder hierarchy")))
                    Else
                        'Create XmlReader and open file
                        xmlContent = New StreamReader(xmlLoadFilePath)
                    End If
                ElseIf XmlHelpTip <> String.Empty Then
                    'Set xmlReader to content of Xml string set
                    xmlContent = New StringReader(XmlHelpTip)
                End If
                ' Exactly one source reaches this point: the file reader or the XmlHelpTip string.
                If Not xmlContent Is Nothing Then

                    'Navigate to node to grab content
                    doc = New XmlDocument()
                    doc.XmlResolver = Nothing
                    Try
                        ' A malformed document is reported and Render returns at once, so nothing
                        ' after this point, the Data field included, is written for this control
                        ' on this request.
                        doc.Load(xmlContent)
                    Catch xe As XmlException
                        OnHelpException(New RichHelpTipExceptionEventArgs("Problem with Xml file. " & xe.Message))
                        CleanUpResource()
                        Return
                    End Try
                    ' The tip is matched on the server ID, not ClientID, so the XML id attribute
                    ' must equal the ID given in markup. Example: ID="tip1" selects <RichHelpTip
                    ' id="tip1"> at any depth, and the first such element wins.
                    tipNode = doc.SelectSingleNode(String.Concat("descendant::RichHelpTip[@id='", Me.ID, "']"))
                    Dim result As String = String.Empty
                    If Not tipNode Is Nothing Then
                        'Validate Code
                        result = tipNode.OuterXml
                        ' Validation against the embedded schema only reports problems through
                        ' HelpException; the transform still runs on content that failed it.
                        If ValidateXml Then
                            Dim xsdStream As Stream = Me.GetType.Assembly.GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpTip.xsd")
                            Dim xsdReader As XmlReader = New XmlTextReader(xsdStream)
                            ValidateXmlContent(xsdReader, result)
                        End If
                    Else
                        ' After CleanUpResource doc is Nothing, but result stays empty, so the
                        ' transform block below is skipped and doc is not used again.
                        CleanUpResource()
                        OnHelpException(New RichHelpTipExceptionEventArgs("No Content for " & Me.ID & " in Xml document."))
                    End If
                    If result <> String.Empty Then
                        ' Reloading doc from the tip's own XML makes that element the document
                        ' root, so the XSLT sees one tip rather than the whole file.
                        doc.LoadXml(result)

                        'Create transform with xslt params
                        Dim xslArgu As New XsltArgumentList()
                        ' BrowserType is always passed, as the member name of the detected type.
                        xslArgu.AddParam("BrowserType", "", RequestBrowserType.ToString)

                        'Set the parameter values if no config or xml content exists, otherwise the xsl transform assigns them
                        If UseConfig = False Then
                            If BodyCssStyle <> String.Empty Then
                                xslArgu.AddParam("BodyCssStyle", "", BodyCssStyle)
                            End If
                            If BodyCssClass <> String.Empty Then
                                xslArgu.AddParam("BodyCssClass", "", BodyCssClass)
                            End If
                            If CloseButtonCssStyle <> String.Empty Then
                                xslArgu.AddParam("CloseButtonCssStyle", "", CloseButtonCssStyle)
                            End If
                            If CloseButtonCssClass <> String.Empty Then
                                xslArgu.AddParam("CloseButtonCssClass", "", CloseButtonCssClass)
                            End If

                            If TitleCssStyle <> String.Empty Then
                                xslArgu.AddParam("TitleCssStyle", "", TitleCssStyle)
                            End If
                            If TitleCssClass <> String.Empty Then
                                xslArgu.AddParam("TitleCssClass", "", TitleCssClass)
                            End If
                            If TextCssStyle <> String.Empty Then
                                xslArgu.AddParam("TextCssStyle", "", TextCssStyle)
                            End If
                            If TextCssClass <> String.Empty Then
                                xslArgu.AddParam("TextCssClass", "", TextCssClass)
                            End If
                            If ImageCssStyle <> String.Empty Then
                                xslArgu.AddParam("ImageCssStyle", "", ImageCssStyle)
                            End If
                            If ImageCssClass <> String.Empty Then
                                xslArgu.AddParam("ImageCssClass", "", ImageCssClass)
                            End If
                            If LinkCssStyle <> String.Empty Then
                                xslArgu.AddParam("LinkCssStyle", "", LinkCssStyle)
                            End If
                            If LinkCssClass <> String.Empty Then
                                xslArgu.AddParam("LinkCssClass", "", LinkCssClass)
                            End If
                        End If

                        ' Each style object stands in for an empty string property: ConvertStyle
                        ' supplies the inline CSS and the object's CssClass is used when set.
                        ' TextStyle, ImageStyle and LinkStyle are read through properties that
                        ' always return an object, so those three always supply a style parameter
                        ' here, possibly an empty one.
                        If _titleStyle IsNot Nothing Then
                            If TitleCssStyle = String.Empty Then
                                xslArgu.AddParam("TitleCssStyle", "", ConvertStyle(_titleStyle))
                            End If
                            If TitleCssClass = String.Empty Then
                                If _titleStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("TitleCssClass", "", _titleStyle.CssClass)
                                End If
                            End If
                        End If
                        If _bodyStyle IsNot Nothing Then
                            If BodyCssStyle = String.Empty Then
                                xslArgu.AddParam("BodyCssStyle", "", ConvertStyle(_bodyStyle))
                            End If
                            If BodyCssClass = String.Empty Then
                                If _bodyStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("BodyCssClass", "", _bodyStyle.CssClass)
                                End If
                            End If

                        End If
                        If TextStyle IsNot Nothing Then
                            If TextCssStyle = String.Empty Then
                                xslArgu.AddParam("TextCssStyle", "", ConvertStyle(TextStyle))
                            End If
                            If TextCssClass = String.Empty Then
                                If TextStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("TextCssClass", "", TextStyle.CssClass)
                                End If
                            End If

                        End If
                        If ImageStyle IsNot Nothing Then
                            If ImageCssStyle = String.Empty Then
                                xslArgu.AddParam("ImageCssStyle", "", ConvertStyle(ImageStyle))
                            End If
                            If ImageCssClass = String.Empty Then
                                If ImageStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("ImageCssClass", "", ImageStyle.CssClass)
                                End If
                            End If

                        End If
                        If LinkStyle IsNot Nothing Then
                            If LinkCssStyle = String.Empty Then
                                xslArgu.AddParam("LinkCssStyle", "", ConvertStyle(LinkStyle))
                            End If
                            If LinkCssClass = String.Empty Then
                                If LinkStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("LinkCssClass", "", LinkStyle.CssClass)
                                End If
                            End If

                        End If
                        If _closeButtonStyle IsNot Nothing Then
                            If CloseButtonCssStyle = String.Empty Then
                                Dim tmpPosition As String = String.Empty
                                ' TopRight appends absolute positioning after the converted CSS.
                                ' Example: a converted color:Red; becomes color:Red;;position:
                                ' absolute;top: 0px;right: 0px.
                                If CloseButtonLocation = ButtonLocation.TopRight Then
                                    tmpPosition = ";position: absolute;top: 0px;right: 0px"
                                End If
                                xslArgu.AddParam("CloseButtonCssStyle", "", ConvertStyle(_closeButtonStyle) + tmpPosition)
                            End If
                            If CloseButtonCssClass = String.Empty Then
                                If _closeButtonStyle.CssClass <> String.Empty Then
                                    xslArgu.AddParam("CloseButtonCssClass", "", _closeButtonStyle.CssClass)
                                End If
                            End If
                        End If

                        ' AutoPostBack is passed only when true and only when the config file did
                        ' not supply it already, since nvc's entries are added below and a second
                        ' AddParam with the same name would be rejected.
                        If AutoPostBack = True Then
                            'If not in nvc, add
                            If nvc Is Nothing OrElse nvc.Item("AutoPostBack") Is Nothing Then
                                xslArgu.AddParam("AutoPostBack", "", AutoPostBack.ToString)
                            End If
                        End If

                        'Add control client ID
                        xslArgu.AddParam("ClientId", "", Me.ClientID)
                        'Add path to Url
                        xslArgu.AddParam("AppPath", "", Page.Request.Url.AbsoluteUri.Replace(Page.Request.Path, "") + Page.Request.ApplicationPath)
                        'Add values in config file to arg list
                        If Not (nvc Is Nothing) Then
                            Dim key As String
                            ' Every config entry becomes a parameter of the same name, holding the
                            ' raw text or the canonical enum name. Just before, ClientId and
                            ' AppPath were added; AppPath removes Path from the absolute URI and
                            ' appends ApplicationPath, so a request for /app/pages/a.aspx in
                            ' application /app gives the server root followed by /app.
                            For Each key In nvc.Keys
                                xslArgu.AddParam(key, "", nvc.Item(key))
                            Next

                        End If

                        Dim xslt As New XslTransform()
                        Dim xslReader As XmlReader = Nothing
                        ' A configured XslFileUrl must map to an existing file; if it does not,
                        ' the failure is reported, xslReader stays Nothing, no transform runs and
                        ' HelpTipHtml keeps whatever it held.
                        If XslFileUrl <> String.Empty Then

                            If File.Exists(Page.MapPath(XslFileUrl)) = False Then
                                CleanUpResource()
                                OnHelpException(New RichHelpTipExceptionEventArgs(String.Format("{0} {1} {2} {3} {4}", "The file", XslFileUrl, "expected at", Page.MapPath(XslFileUrl), "doesn't exist.")))
                            Else
                                'Create XSLT from filepath
                                xslReader = New XmlTextReader(Page.MapPath(XslFileUrl))
                            End If
                        Else
                            'Create XslFile from RichHelpTip.xslt resource file
                            Dim xsltStream As Stream = Me.GetType.Assembly.GetManifestResourceStream("MimeVex.Web.UI.RichHelpTipControl.RichHelpTransform.xslt")
                            xslReader = New XmlTextReader(xsltStream)
                        End If
                        If Not xslReader Is Nothing Then
                            'Load xsl into transform
                            xslt.Load(xslReader, Nothing, Nothing)
                            'write to a stringwriter
                            Dim helpWriter As New StringWriter()
                            Try
                                ' An XsltException is reported without stopping the method:
                                ' HelpTipHtml still receives whatever the writer collected before
                                ' the failure, possibly nothing.
                                xslt.Transform(doc, xslArgu, helpWriter, Nothing)
                            Catch xxe As XsltException
                                OnHelpException(New RichHelpTipExceptionEventArgs("Problem with XML transform to HTML. " & xxe.Message))

                            End Try
                            CleanUpResource()
                            HelpTipHtml = helpWriter.ToString()
                        End If
                    End If
                End If
                ' Content from XML is written exactly as the transform produced it, with no div
                ' added here; the built-in layout below is used only for HelpTipHtml or Text given
                ' directly.
                If (UseXmlFile OrElse XmlHelpTip <> String.Empty) Then
                    'Set as html is empty
                    'Render Html content
                    writer.Write(HelpTipHtml)
                Else
                    'Html was retrieved from the built in presentation 
                    'Render tip if not in Postback from server.
                    Dim bRenderHelpTipDiv As Boolean = True
                    ' With AutoPostBack, the built-in body is left out of a first request; the
                    ' show postback renders it.
                    If AutoPostBack = True AndAlso Page.IsPostBack = False Then
                        bRenderHelpTipDiv = False
                    End If
                    If bRenderHelpTipDiv Then
                        'Render Help tip body
                        Select Case CloseButtonType
                            ' The close button is built per render like the show button; None
                            ' leaves _closeButton Nothing, so no close handler or close markup is
                            ' emitted.
                            Case ButtonType.Button
                                _closeButton = New Button()
                                _closeButton.ID = "Close"
                                DirectCast(_closeButton, Button).Text = CloseButtonText
                                Controls.Add(_closeButton)
                            Case ButtonType.Link
                                _closeButton = New LinkButton()
                                _closeButton.ID = "Close"
                                DirectCast(_closeButton, LinkButton).Text = CloseButtonText
                                Controls.Add(_closeButton)
                            Case ButtonType.Image
                                _closeButton = New ImageButton()
                                _closeButton.ID = "Close"
                                If CloseButtonImageUrl <> String.Empty Then
                                    DirectCast(_closeButton, ImageButton).ImageUrl = CloseButtonImageUrl
                                    DirectCast(_closeButton, ImageButton).ToolTip = CloseButtonText

                                End If
                                Controls.Add(_closeButton)
                        End Select
                        'The following 3 lines are for the close button, or when the Link is selected by the user in a window or popup

                        Dim closeDiv As String = If(AutoPostBack, "document.forms[0].submit();", "return false;")
                        ' With AutoPostBack, closing also submits the page: from the page itself
                        ' in Div mode, from the opener of a separate window, or from the parent of
                        ' a popup, matching where the content runs in each display mode.
                        Dim closeWin As String = If(AutoPostBack, "opener.document.forms[0].submit();", "")
                        Dim closePop As String = If(AutoPostBack, "parent.document.forms[0].submit();", "")

                        'Assign Response functions to the closeButton and feedback if on the tip
                        Select Case HelpDisplayType
                            Case DisplayMode.Popup
                                If Not _closeButton Is Nothing Then
                                    ' In Popup mode the content runs inside the popup, so
                                    ' page-level functions such as popup.hide and postFeedback are
                                    ' reached through parent.
                                    _closeButton.Attributes.Add("onclick", "parent.popup.hide();" & closePop)
                                End If
                                If FeedbackLocation <> ElementLocation.None Then
                                    _yesButton.Attributes.Add("onclick", "parent.postFeedback('true','" & Me.ClientID & "');")
                                    _noButton.Attributes.Add("onclick", "parent.postFeedback('false','" & Me.ClientID & "');")
                                End If

                            Case DisplayMode.Window
                                If Not _closeButton Is Nothing Then
                                    ' Window mode: the content sits in a separate browser window,
                                    ' so feedback calls go to opener and the window closes itself
                                    ' after an answer.
                                    _closeButton.Attributes.Add("onclick", "window.close();" & closeWin)
                                End If
                                If FeedbackLocation <> ElementLocation.None Then
                                    _yesButton.Attributes.Add("href", "javascript:opener.postFeedback('true','" & Me.ClientID & "');window.close();")
                                    _noButton.Attributes.Add("href", "javascript:opener.postFeedback('false','" & Me.ClientID & "');window.close();")
                                End If

                            Case DisplayMode.Div
                                If Not _closeButton Is Nothing Then
                                    ' Div mode: closing only hides the inline content div, and
                                    ' feedback calls postFeedback directly in the page.
                                    _closeButton.Attributes.Add("onclick", "document.getElementById('" + Me.ClientID + "_Content').style.display='none';" & closeDiv)
                                End If
                                If FeedbackLocation <> ElementLocation.None Then
                                    _yesButton.Attributes.Add("href", "javascript:postFeedback('true','" & Me.ClientID & "');")
                                    _noButton.Attributes.Add("href", "javascript:postFeedback('false','" & Me.ClientID & "');")
                                End If
                        End Select

                        'Set the enum as an Html TagName
                        Dim breakTag As HtmlTextWriterTag = DirectCast([Enum].Parse(GetType(HtmlTextWriterTag), HelpSectionBreak.ToString, True), HtmlTextWriterTag)
                        ' The content div is written by hand so its id is exactly
                        ' ClientID_Content, the name the generated scripts and close handlers look
                        ' up.
                        writer.WriteBeginTag("div")
                        writer.WriteAttribute("id", Me.ClientID + "_Content")
                        writer.WriteAttribute("type", HelpDisplayType.ToString())
                        ' Height and Width carry only the Unit's number, so a height of 150px is
                        ' written as 150 and the unit is dropped.
                        writer.WriteAttribute("Height", HeightDisplay.Value.ToString)
                        If AutoHeightResize Then
                            writer.AddStyleAttribute(HtmlTextWriterStyle.Height, "auto")
                        End If
                        writer.WriteAttribute("Width", WidthDisplay.Value.ToString)

                        writer.WriteAttribute("scroll", If(PopupScroll, "yes", "no"))

                        'Build the style attribute as the writer has a bug if the 2 stylewithincssstyle  is called by 2 separate attributes
                        Dim strBStyle As New StringBuilder()
                        ' Inline CSS precedence: BodyCssStyle text first, else the converted
                        ' BodyStyle. Pieces are joined without separators, so BodyCssStyle needs a
                        ' trailing semicolon; for example color:blue; followed by Display:none;
                        ' gives color:blue;Display:none;.
                        If BodyCssStyle <> String.Empty Then
                            strBStyle.Append(BodyCssStyle)
                        ElseIf Not _bodyStyle Is Nothing Then
                            strBStyle.Append(ConvertStyle(_bodyStyle))
                            If _bodyStyle.CssClass <> String.Empty Then
                                writer.WriteAttribute("class", _bodyStyle.CssClass)
                            End If

                        End If
                        If BodyCssClass <> String.Empty Then
                            writer.WriteAttribute("class", BodyCssClass)
                        End If
                        ' Display:none is always appended, so the content stays hidden until the
                        ' client script shows it.
                        strBStyle.Append("Display:none;")
                        If PopupScroll AndAlso HelpDisplayType = DisplayMode.Div AndAlso _
                           AutoHeightResize = False Then
                            ' overflow:auto applies only to the inline Div mode with scrolling on
                            ' and a fixed rather than automatic height.
                            strBStyle.Append("overflow:auto;")
                        End If
                        writer.WriteAttribute("style", strBStyle.ToString())
                        writer.Write(HtmlTextWriter.TagRightChar)
                        ' HelpTipHtml given directly replaces the whole built-in title, text,
                        ' image and link layout inside the div; the close button is still added
                        ' after it.
                        If HelpTipHtml <> String.Empty Then
                            writer.RenderBeginTag(HtmlTextWriterTag.Span)
                            writer.Write(HelpTipHtml)
                            writer.RenderEndTag()
                        Else
                            'Render Title
                            If Title <> String.Empty Then
                                ' _helpTitle only contributes an empty span wrapper; the
                                ' attributes queued next land on the TitleTag element, giving for
                                ' example <h3 id="tip1_Header" style="...">Title</h3> inside that
                                ' span.
                                _helpTitle.RenderBeginTag(writer)
                                writer.AddAttribute(HtmlTextWriterAttribute.Id, Me.ClientID + "_Header")

                                If TitleCssStyle <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, TitleCssStyle)
                                ElseIf Not _titleStyle Is Nothing Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, ConvertStyle(_titleStyle))
                                    If _titleStyle.CssClass <> String.Empty Then
                                        writer.AddAttribute(HtmlTextWriterAttribute.Class, _titleStyle.CssClass)
                                    End If
                                End If
                                If TitleCssClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, TitleCssClass)
                                End If

                                writer.RenderBeginTag(TitleTag)
                                writer.Write(Title)
                                writer.RenderEndTag()
                                _helpTitle.RenderEndTag(writer)
                                ' Heading tags end the title block themselves; a tag whose name
                                ' does not start with H is followed by the section break. Example:
                                ' TitleTag B renders <b>Title</b><p>.
                                If Not TitleTag.ToString.StartsWith("H") Then
                                    writer.WriteFullBeginTag(breakTag.ToString().ToLower())
                                End If

                            End If
                            'Render the HelpText
                            If Text <> String.Empty Then
                                'Only set style if no css file being used
                                If TextCssStyle <> String.Empty Then
                                    ' Resetting ControlStyle stops the TextStyle settings from
                                    ' writing a style of their own, so the TextCssStyle text is
                                    ' the only inline CSS on the label.
                                    _helpText.ControlStyle.Reset()
                                    _helpText.Attributes.Add("style", TextCssStyle)
                                End If

                                If TextCssClass <> String.Empty Then
                                    _helpText.CssClass = TextCssClass
                                End If

                                _helpText.RenderControl(writer)

                                writer.WriteFullBeginTag(breakTag.ToString().ToLower())
                            End If

                            'Append HelpImages
                            For Each img As HelpImage In Images
                                ' Each image becomes an <img> followed by the section break;
                                ' ImageCssStyle text wins over ImageStyle, and ImageCssClass is
                                ' added as well when set.
                                writer.AddAttribute(HtmlTextWriterAttribute.Src, img.ImageUrl)
                                writer.AddAttribute(HtmlTextWriterAttribute.Alt, img.Alternate)
                                If ImageCssStyle <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, ImageCssStyle)
                                ElseIf Not _imageStyle Is Nothing Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, ConvertStyle(_imageStyle))
                                    If _imageStyle.CssClass <> String.Empty Then
                                        writer.AddAttribute(HtmlTextWriterAttribute.Class, _imageStyle.CssClass)
                                    End If
                                End If
                                If ImageCssClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, ImageCssClass)
                                End If
                                writer.RenderBeginTag(HtmlTextWriterTag.Img)
                                writer.RenderEndTag()
                                writer.WriteFullBeginTag(breakTag.ToString().ToLower())
                            Next

                            'Pre render Feedback Link attributes
                            Dim fStyle As String = String.Empty
                            Dim fClass As String = String.Empty
                            ' fStyle and fClass are worked out once and reused for the feedback
                            ' buttons and every help link: LinkCssStyle text wins over LinkStyle,
                            ' whose class is used unless LinkCssClass is set.
                            If LinkCssStyle <> String.Empty Then
                                fStyle = LinkCssStyle
                            ElseIf Not LinkStyle Is Nothing Then
                                fStyle = ConvertStyle(LinkStyle)
                                fClass = LinkStyle.CssClass
                            End If
                            If LinkCssClass <> String.Empty Then
                                fClass = LinkCssClass
                            End If
                            ' The See Also heading is styled like the help text: TextCssStyle, or
                            ' else the label's converted ControlStyle and its class.
                            If Links.Count > 0 Then
                                If TextCssStyle <> String.Empty Then
                                    _helpText.ControlStyle.Reset()
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, TextCssStyle)
                                Else
                                    If Not _helpText.ControlStyle Is Nothing Then
                                        writer.AddAttribute(HtmlTextWriterAttribute.Style, ConvertStyle(_helpText.ControlStyle))
                                        If _helpText.CssClass <> String.Empty Then
                                            writer.AddAttribute(HtmlTextWriterAttribute.Class, _helpText.CssClass)
                                        End If
                                    End If
                                End If

                                If TextCssClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, TextCssClass)
                                End If
                                writer.RenderBeginTag(HtmlTextWriterTag.Span) '<span class="CssClass">LinkTitle</span>
                                writer.Write(LinkTitleText)
                                writer.RenderEndTag()
                            End If
                            ' The feedback buttons take the link style and class here; they are
                            ' rendered further down, at the Right position after the heading or at
                            ' the Below position after the links.
                            If FeedbackLocation <> ElementLocation.None Then

                                'Only want to set style when not using a steadfast file.
                                If fStyle <> String.Empty Then
                                    _yesButton.Attributes.Add("style", fStyle)
                                    _noButton.Attributes.Add("style", fStyle)

                                End If
                                If fClass <> String.Empty Then
                                    _yesButton.CssClass = fClass
                                    _noButton.CssClass = fClass
                                End If
                            End If
                            'Render Feedback Inline
                            If FeedbackLocation = ElementLocation.Right Then
                                ' Feedback on the right is shifted 15% to the right. FeedbackCssStyle is
                                ' appended after, so its declarations come later and win.
                                Dim cssStyle1 As String = "position:relative; left:15%;"
                                If FeedbackCssStyle <> String.Empty Then
                                    cssStyle1 = cssStyle1 & FeedbackCssStyle
                                End If
                                writer.AddAttribute(HtmlTextWriterAttribute.Style, cssStyle1)

                                If FeedbackCssClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, FeedbackCssClass)
                                End If
                                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                                writer.Write(FeedbackTitleText)
                                writer.Write("&nbsp;")
                                ' Button captions are assigned just before rendering, so the
                                ' current FeedbackYesResponse and FeedbackNoResponse values are
                                ' used.
                                _yesButton.Text = FeedbackYesResponse
                                _yesButton.RenderControl(writer)
                                writer.Write("&nbsp;")
                                _noButton.Text = FeedbackNoResponse
                                _noButton.RenderControl(writer)
                                writer.RenderEndTag()
                            End If

                            'Render links with CssStyle set at the object. i.e not in a steadfast file
                            For Each lnk As Link In Links
                                'builds <br/><a href="[rendered] StyleAttribute ClassAttribute>LinkText</a> 
                                writer.WriteFullBeginTag("br")
                                ' Each link is written as a <br> and then an anchor whose target
                                ' attribute is the LinkTarget member name, for example _blank.
                                writer.AddAttribute(HtmlTextWriterAttribute.Href, lnk.LinkUrl)
                                writer.AddAttribute(HtmlTextWriterAttribute.Target, LinkTarget.ToString)
                                If fStyle <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, fStyle)
                                End If
                                If fClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, fClass)
                                End If
                                'Add link event
                                If HelpDisplayType = DisplayMode.Popup Then
                                    ' In Popup mode the anchor sits inside the popup, so onclick
                                    ' opens the URL from the parent page instead: in a new window
                                    ' for _blank, otherwise by changing the parent's own location.
                                    Dim targetFunc As String = String.Empty
                                    If LinkTarget = Target._blank Then
                                        'Configured to open in a new window
                                        targetFunc = "parent.window.open('" + lnk.LinkUrl + "');"
                                    Else
                                        'Configured to open in same window
                                        targetFunc = "parent.location.href='" + lnk.LinkUrl + "';"
                                    End If
                                    writer.AddAttribute("onclick", targetFunc)
                                End If
                                writer.RenderBeginTag(HtmlTextWriterTag.A)
                                writer.Write(lnk.LinkText)
                                writer.RenderEndTag()
                            Next
                            writer.WriteFullBeginTag(breakTag.ToString().ToLower())
                            'Render Feedback Below
                            If FeedbackLocation = ElementLocation.Below OrElse FeedbackLocation = ElementLocation.SetInCssStyle Then
                                ' Below and SetInCssStyle share this placement after the links,
                                ' followed by a section break; the span takes FeedbackCssStyle and
                                ' FeedbackCssClass when they are set.
                                If FeedbackCssStyle <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Style, FeedbackCssStyle)
                                End If
                                If FeedbackCssClass <> String.Empty Then
                                    writer.AddAttribute(HtmlTextWriterAttribute.Class, FeedbackCssClass)
                                End If
                                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                                writer.Write(FeedbackTitleText)
                                writer.Write("&nbsp;")
                                _yesButton.Text = FeedbackYesResponse
                                _yesButton.RenderControl(writer)
                                writer.Write("&nbsp;")
                                _noButton.Text = FeedbackNoResponse
                                _noButton.RenderControl(writer)
                                writer.RenderEndTag()
                                writer.WriteFullBeginTag(breakTag.ToString().ToLower())
                            End If
                        End If
                        'Render Controls if configured
                        If Not _closeButton Is Nothing Then
                            ' Close button styling: CloseButtonCssStyle text or else
                            ' CloseButtonStyle, with CloseButtonCssClass added when set.
                            If CloseButtonCssStyle <> String.Empty Then
                                _closeButton.Attributes.Add("style", CloseButtonCssStyle)
                            ElseIf Not _closeButtonStyle Is Nothing Then
                                _closeButton.ApplyStyle(_closeButtonStyle)
                            End If
                            If CloseButtonCssClass <> String.Empty Then
                                _closeButton.CssClass = CloseButtonCssClass
                            End If

                            ' TopRight positioning goes through the button's Style collection,
                            ' which is merged into its rendered style attribute.
                            If CloseButtonLocation = ButtonLocation.TopRight Then
                                _closeButton.Style.Item("top") = "0"
                                _closeButton.Style.Item("right") = "0"
                                _closeButton.Style.Item("position") = "absolute"
                            End If
                            ' The close button is rendered inside the content div, so it appears
                            ' and hides together with the content.
                            _closeButton.RenderControl(writer)
                        End If
                        writer.WriteEndTag("div")
                    End If
                End If
            End If
            'Return null value to web for server side
            _responseData.Value = String.Empty
            ' Clearing before rendering means the browser always receives an empty Data field, so
            ' a later postback carries only what its own client action wrote.
            _responseData.RenderControl(writer)

            ' Throws unless the control is inside a form with runat=server, which the postbacks
            ' through the Data field depend on.
            Page.VerifyRenderingInServerForm(Me)

        End Sub

        ''' <summary>
        ''' Packs this control's state into nine slots in the order LoadViewState reads them. Links
        ''' and Images contribute only when they hold entries, and each style only when its object
        ''' was created.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Dim baseState As Object = MyBase.SaveViewState()
            Dim linksState As Object = Nothing
            If Not _links Is Nothing AndAlso _links.Count > 0 Then
                linksState = _links.SaveViewState()
            End If
            Dim imagesState As Object = Nothing
            If Not _images Is Nothing AndAlso _images.Count > 0 Then
                imagesState = _images.SaveViewState()
            End If

            Dim allStates As Object() = New Object(8) {baseState, _
            If(_titleStyle IsNot Nothing, DirectCast(_titleStyle, IStateManager).SaveViewState(), Nothing), _
            If(_bodyStyle IsNot Nothing, DirectCast(_bodyStyle, IStateManager).SaveViewState(), Nothing), _
            If(_buttonStyle IsNot Nothing, DirectCast(_buttonStyle, IStateManager).SaveViewState(), Nothing), _
            If(_linkStyle IsNot Nothing, DirectCast(_linkStyle, IStateManager).SaveViewState(), Nothing), _
            If(_imageStyle IsNot Nothing, DirectCast(_imageStyle, IStateManager).SaveViewState(), Nothing), linksState, imagesState, If(Not _closeButtonStyle Is Nothing, DirectCast(_closeButtonStyle, IStateManager).SaveViewState(), Nothing)}

            Dim values As Object() = allStates
            ' Any non-null slot returns the whole array; when all nine are null, Nothing is
            ' returned and the control adds nothing to the page's view state. Example: only
            ' TitleStyle changed gives slot 1 non-null, so the array is kept.
            For i As Integer = 0 To values.Length - 1
                Dim state As Object = values(i)
                If state IsNot Nothing Then
                    Return allStates
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the showPopup call used by every client hook, with arguments in this order:
        ''' client ID, content div ID, stylesheet path, title, window features, auto height, X and Y
        ''' offsets, event name and margin. Example: ClientID tip1, Title Name, WindowFeatures
        ''' {resizable}, defaults otherwise and event show give
        ''' showPopup('tip1','tip1_Content','','Name','resizable',true,0,0,'show',10).
        ''' </summary>
        Private Function ShowScript(ByVal controlEvent As String) As String
            'Statement added to each control to deal with the 
            '.css path as a .css file from a root can't be found from a child page structures i.e. /RichHelpTip/...
            'consequently need to map from the moment its declaration is known. (No way to encapsulate this function)
            Dim cssSheetPath As String = String.Empty
            ' The stylesheet path is passed only when CssSheetUrl maps to an existing file;
            ' otherwise an empty string goes in its place.
            If File.Exists(Page.MapPath(CssSheetUrl)) Then
                cssSheetPath = CssSheetUrl
            End If
            Dim argFeatures As String = String.Join(",", WindowFeatures)
            Dim strBuilder As New StringBuilder
            'Use the primitive underlying property so unit values like em,pt etc can be set in the window.open() method.
            strBuilder.Append("showPopup('")
            strBuilder.Append(Me.ClientID)
            strBuilder.Append("','")
            strBuilder.Append(Me.ClientID)
            strBuilder.Append("_Content','")
            strBuilder.Append(cssSheetPath)
            strBuilder.Append("','")
            strBuilder.Append(Title)
            strBuilder.Append("','")
            strBuilder.Append(argFeatures)
            strBuilder.Append("',")
            ' Boolean.ToString gives True or False; lowering it yields a JavaScript literal.
            strBuilder.Append(AutoHeightResize.ToString.ToLower)
            strBuilder.Append(",")
            ' Only Unit.Value is appended, so an offset of 5pt arrives as 5 with its unit dropped.
            strBuilder.Append(DisplayOffsetX.Value)
            strBuilder.Append(",")
            strBuilder.Append(DisplayOffsetY.Value)
            strBuilder.Append(",'")
            strBuilder.Append(controlEvent)
            strBuilder.Append("',")
            strBuilder.Append(DefaultMargin.Value)
            strBuilder.Append(")")
            Return strBuilder.ToString
        End Function

        ''' <summary>
        ''' Starts change tracking on every style object and list already created; those created
        ''' later start tracking inside their property getters. Either way, changes made after Init
        ''' are recorded and written out by SaveViewState.
        ''' </summary>
        Protected Overrides Sub TrackViewState()

            MyBase.TrackViewState()
            If Not _titleStyle Is Nothing Then
                DirectCast(_titleStyle, IStateManager).TrackViewState()
            End If
            If Not _bodyStyle Is Nothing Then
                DirectCast(_bodyStyle, IStateManager).TrackViewState()
            End If
            If Not _buttonStyle Is Nothing Then
                DirectCast(_buttonStyle, IStateManager).TrackViewState()
            End If
            If Not _linkStyle Is Nothing Then
                DirectCast(_linkStyle, IStateManager).TrackViewState()

            End If
            If Not _imageStyle Is Nothing Then
                DirectCast(_imageStyle, IStateManager).TrackViewState()

            End If
            If Not _links Is Nothing Then
                _links.TrackViewState()
            End If
            If Not _images Is Nothing Then
                _images.TrackViewState()
            End If
            If Not _closeButtonStyle Is Nothing Then
                DirectCast(_closeButtonStyle, IStateManager).TrackViewState()
            End If

        End Sub

        ''' <summary>
        ''' Validates one tip's XML by reading a validating reader to the end; each schema problem
        ''' arrives in xmlValid_ValidationEventHandler, and a malformed fragment raises
        ''' XmlException, reported here. Nothing is returned, so Render continues whatever the
        ''' outcome.
        ''' </summary>
        Private Sub ValidateXmlContent(ByVal xsdSchema As XmlReader, ByVal xmlCheck As String)
            Dim schemaCol As XmlSchemaCollection = New XmlSchemaCollection()
            schemaCol.Add("", xsdSchema)
            ' XmlNodeType.Element parses the string as an element fragment, which matches the
            ' OuterXml of the tip node passed in.
            Dim xmlString As XmlReader = New XmlTextReader(xmlCheck, XmlNodeType.Element, Nothing)
            Dim validReader As New XmlValidatingReader(xmlString)
            validReader.Schemas.Add(schemaCol)
            validReader.ValidationType = ValidationType.Auto
            AddHandler validReader.ValidationEventHandler, AddressOf xmlValid_ValidationEventHandler
            Try
                Do While (validReader.Read())
                Loop
            Catch ex As XmlException
                OnHelpException(New RichHelpTipExceptionEventArgs("Problem with Xml file. " & ex.Message))
                Return

            End Try

        End Sub

        Private Sub xmlValid_ValidationEventHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
            ' Only Error severity is reported; warnings are ignored.
            If (args.Severity = XmlSeverityType.Error) Then
                OnHelpException(New RichHelpTipExceptionEventArgs("Validation error with Xml document. " & args.Message))
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Indicates whether the Help Tip is activiated when a control to help gets focus.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Automatically display help when focus on ControlToHelp."), _
           DefaultValue(GetType([Boolean]), "False")> _
        Public Property AutoDisplayEnabled() As Boolean
            Get
                ' Boolean properties keep their value in ViewState and treat a missing entry as
                ' False here; AutoHeightResize, UseBrowserCulture, UseConfig and ValidateXml use
                ' Is Nothing OrElse instead, so they default to True.
                Dim bln As Object = ViewState.Item("AutoDisplayEnabled")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("AutoDisplayEnabled") = Value
            End Set
        End Property

        ''' <summary>
        '''  Spefifies the HTML auto supplied height will be used to display the Body Dviv.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), DescriptionAttribute("Auto size the display height to content."), CategoryAttribute("Appearance"), DefaultValue(GetType([Boolean]), "True")> _
        Public Property AutoHeightResize() As Boolean
            Get
                ' A missing entry means True. When on, showPopup receives true, and the content
                ' div gets no overflow:auto even with scrolling enabled.
                Dim bln As Object = ViewState.Item("AutoHeightResize")
                Return bln Is Nothing OrElse DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("AutoHeightResize") = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether clicking the button raises a postback.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
        System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Automatically postback to the server when the image is clicked."), _
        DefaultValue(GetType([Boolean]), "False")> _
        Public Property AutoPostBack() As Boolean
            Get
                ' Off: the tip opens purely in the browser. On: the show button posts back with
                ' "show" in the Data field, the content is rendered only on that postback, and
                ' closing submits the form.
                Dim bln As Object = ViewState("AutoPostBack")
                Return bln IsNot Nothing AndAlso DirectCast(bln, Boolean)
            End Get
            Set(ByVal Value As Boolean)
                ViewState("AutoPostBack") = Value
            End Set
        End Property

        ''' <summary>
        ''' Css classname applied to the Body content div.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Css class name of the RichHelpTip display body element."), _
        DefaultValue(GetType(String), "")> _
        Public Property BodyCssClass() As String
            Get
                ' String properties return String.Empty rather than Nothing when unset, so every
                ' caller here compares against String.Empty only.
                Dim value As String = DirectCast(ViewState.Item("BodyCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("BodyCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' Css style applied to the Body content div.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Css style of the RichHelpTip display body element."), _
        DefaultValue(GetType(String), "")> _
        Public Property BodyCssStyle() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("BodyCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("BodyCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <NotifyParentProperty(True), CategoryAttribute("Style"), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), Description("The style to be applied to the Display body.")> _
        Public Overridable ReadOnly Property BodyStyle() As Style
            Get

                ' Created on first read; if view-state tracking is already on, the new Style
                ' starts tracking at once so later changes are saved. SaveViewState skips it while
                ' it is still Nothing.
                If _bodyStyle Is Nothing Then
                    _bodyStyle = New Style()

                    If IsTrackingViewState Then
                        DirectCast(_bodyStyle, IStateManager).TrackViewState()

                    End If
                End If

                Return _bodyStyle
            End Get
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), PersistenceMode(PersistenceMode.InnerProperty), NotifyParentProperty(True), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), Description("The style to be applied to the show help image button.")> _
        Public Overridable ReadOnly Property ButtonStyle() As Style
            Get

                ' Same lazy creation as BodyStyle; applied to the show button only when
                ' ShowButtonCssStyle is empty.
                If _buttonStyle Is Nothing Then
                    _buttonStyle = New Style()

                    If IsTrackingViewState Then
                        DirectCast(_buttonStyle, IStateManager).TrackViewState()

                    End If
                End If

                Return _buttonStyle
            End Get
        End Property
        ''' <summary>
        ''' Specifies if the control causes validation.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
                System.ComponentModel.Bindable(True), _
                DescriptionAttribute("Causes Validation."), _
                  DefaultValue(GetType([Boolean]), "False")> _
        Public Property CausesValidation() As Boolean
            Get
                ' Copied onto the show button at render; when True, clicking it runs the page's
                ' validators before the postback.
                Dim bln As Object = ViewState.Item("CausesValidation")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("CausesValidation") = [Value]
            End Set
        End Property

        ''' <summary>
        ''' CssClass of the Close Button
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssClass of Close Button."), _
         DefaultValue(GetType(String), "")> _
        Public Property CloseButtonCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("CloseButtonCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("CloseButtonCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' CssStyle of the Close Button
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssStyle of Close Button."), _
         DefaultValue(GetType(String), "")> _
        Public Property CloseButtonCssStyle() As String
            Get
                ' In the built-in layout this text becomes the close button's style attribute and
                ' replaces CloseButtonStyle entirely; with UseConfig off it is also passed to the
                ' XSLT.
                Dim value As String = DirectCast(ViewState.Item("CloseButtonCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("CloseButtonCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' Image Url for the Close Button
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Image Url Close Button."), _
         DefaultValue(GetType(String), ""), _
         EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor))> _
        Public Property CloseButtonImageUrl() As String
            Get
                ' Without an image URL the Image close button renders with neither an image nor a
                ' tooltip.
                Dim value As String = DirectCast(ViewState.Item("CloseButtonImageUrl"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("CloseButtonImageUrl") = Value
            End Set
        End Property

        ''' <summary>
        ''' Close button location either position absolute top, right or bottom left using css styles.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
        DefaultValue(GetType(ButtonLocation), "TopRight"), _
        Description("Close button location.")> _
        Public Property CloseButtonLocation() As ButtonLocation
            Get
                ' Enum properties are stored as their member name and parsed back; a stored name
                ' that is not a member makes Enum.Parse throw ArgumentException. TopRight is the
                ' fallback here.
                Dim bl As String = DirectCast(ViewState.Item("CloseButtonLocation"), String)
                If Not bl Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(ButtonLocation), bl), ButtonLocation)
                End If
                Return ButtonLocation.TopRight
            End Get
            Set(ByVal Value As ButtonLocation)
                ViewState.Item("CloseButtonLocation") = Value.ToString()
            End Set
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), PersistenceMode(PersistenceMode.InnerProperty), NotifyParentProperty(True), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), Description("The style to be applied to the close help image button.")> _
        Public Overridable ReadOnly Property CloseButtonStyle() As Style
            Get

                ' Same lazy creation and tracking as the other style objects; the TopRight
                ' positioning is added on top of it at render.
                If _closeButtonStyle Is Nothing Then
                    _closeButtonStyle = New Style()

                    If IsTrackingViewState Then
                        DirectCast(_closeButtonStyle, IStateManager).TrackViewState()

                    End If
                End If

                Return _closeButtonStyle
            End Get
        End Property

        ''' <summary>
        ''' Text of the Close ImageButton.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text of Close Button."), _
         DefaultValue(GetType(String), "Close")> _
        Public Property CloseButtonText() As String
            Get
                ' Caption of Button and Link close buttons, and the tooltip of the Image one when
                ' CloseButtonImageUrl is set.
                Dim value As String = DirectCast(ViewState.Item("CloseButtonText"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return "Close"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("CloseButtonText") = Value
            End Set
        End Property

        ''' <summary>
        ''' The Close Button type.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Display mode of the RichHelpTip."), _
         DefaultValue(GetType(ButtonType), "Image")> _
        Public Property CloseButtonType() As ButtonType
            Get
                ' Image is the fallback, so a close button is rendered unless CloseButtonType is
                ' set to None.
                Dim action As String = DirectCast(ViewState.Item("CloseButtonType"), String)
                If Not action Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(ButtonType), action), ButtonType)
                End If
                Return ButtonType.Image

            End Get
            Set(ByVal Value As ButtonType)
                ViewState.Item("CloseButtonType") = Value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Specifies the Url of the XMl configuration file which can be used to define parameters of the Help Tip.. 
        ''' </summary>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor)), _
         DescriptionAttribute("Url of the config file used for the help tip content."), _
         DefaultValueAttribute(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         CategoryAttribute("Behaviour")> _
        Public Property ConfigFileUrl() As String
            Get
                ' A URL that Page.MapPath resolves; OnPreRender checks the mapped path with
                ' File.Exists before using it.
                Dim url As String = DirectCast(ViewState.Item("ConfigFileUrl"), String)
                If Not url Is Nothing Then
                    Return url
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ConfigFileUrl") = Value
            End Set
        End Property

        ''' <summary>
        ''' Building the children on any access to Controls keeps the fixed child fields from being
        ''' Nothing whenever the framework or Render works with the collection.
        ''' </summary>
        Public Overrides ReadOnly Property Controls() As ControlCollection
            Get
                EnsureChildControls()
                Return MyBase.Controls
            End Get
        End Property

        ''' <summary>
        ''' The control id to display the help tip for. If empty, the button must be used to display.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
        System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Control ID for auto focus or F1 key display."), _
        DefaultValue(GetType(String), "")> _
        Public Property ControlToHelp() As String
            Get
                ' Server ID of the control to hook; FindHelpControl searches the whole page for
                ' the first control with this ID.
                Dim strControlID As String = DirectCast(ViewState.Item("ControlToHelp"), String)
                If Not strControlID Is Nothing Then
                    Return strControlID
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ControlToHelp") = Value
            End Set
        End Property

        ''' <summary>
        ''' The URL of the External CSS Sheet to import transforms into the RichHelpTip.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor)), _
         System.ComponentModel.Bindable(True), _
         CategoryAttribute("Appearance"), _
        DescriptionAttribute("Url of external CSS style sheet."), _
        DefaultValueAttribute(GetType(String), "")> _
        Public Property CssSheetUrl() As String
            Get
                ' Used in two places: mapped and checked for existence before the stylesheet
                ' script is registered, and passed to showPopup when the file exists.
                Dim url As String = DirectCast(ViewState.Item("CssSheetUrl"), String)
                If Not url Is Nothing Then
                    Return url
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("CssSheetUrl") = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets the culture to be used in the HelpTip, Default is the the CurrentCulture of the page.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Default culture for HelpTip.")> _
        Public Property Culture() As System.Globalization.CultureInfo
            Get

                ' Stored as a CultureInfo object; when unset, the current thread's culture is
                ' returned, so the default follows the culture of each request.
                Dim ci As Object = ViewState.Item("Culture")
                If Not ci Is Nothing Then
                    Return DirectCast(ci, CultureInfo)
                Else
                    Return System.Threading.Thread.CurrentThread.CurrentCulture
                End If
            End Get
            Set(ByVal Value As System.Globalization.CultureInfo)
                ViewState.Item("Culture") = Value
            End Set
        End Property

        ''' <summary>
        ''' Not for use by external applications: Sets the culture to be used in the HelpTip, Default is the the BrowserUser Language
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DescriptionAttribute("Default culture for HelpTip.")> _
        Private Property CultureUser() As System.Globalization.CultureInfo
            Get

                ' Set in OnPreRender from the browser's first language; when unset it falls back
                ' to the thread culture, as Culture does.
                Dim ci As Object = ViewState.Item("CultureUser")
                If Not ci Is Nothing Then
                    Return DirectCast(ci, CultureInfo)
                Else
                    Return System.Threading.Thread.CurrentThread.CurrentCulture
                End If
            End Get
            Set(ByVal Value As CultureInfo)
                ViewState.Item("CultureUser") = Value
            End Set
        End Property

        ''' <summary>
        ''' The margin width/height for the body div.
        ''' </summary>
        ''' <remarks>Used for width/height calculations</remarks>
        <System.ComponentModel.Bindable(True), _
        CategoryAttribute("Layout"), _
        DescriptionAttribute("Default margin for RichHelpTip display."), _
        DefaultValue(10)> _
               Public Property [DefaultMargin]() As System.Web.UI.WebControls.Unit
            Get
                ' Unit.Parse("10") gives 10 pixels; only its number reaches showPopup.
                Dim margin As Object = ViewState.Item("DefaultMargin")
                If Not margin Is Nothing Then
                    Return DirectCast(margin, Unit)
                Else
                    Return Unit.Parse("10")
                End If
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ViewState.Item("DefaultMargin") = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicates the client display event(click/mouseover) to produce the popup.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         DefaultValue(GetType(DisplayEventType), "onclick")> _
        Public Property DisplayEvent() As DisplayEventType
            Get
                ' The member name is used directly as the attribute name on the show button, so
                ' each DisplayEventType member must be a valid event attribute such as onclick or
                ' onmouseover.
                Dim bl As String = DirectCast(ViewState.Item("DisplayEvent"), String)
                If Not bl Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(DisplayEventType), bl), DisplayEventType)
                Else
                    Return DisplayEventType.onclick
                End If
            End Get
            Set(ByVal Value As DisplayEventType)
                ViewState.Item("DisplayEvent") = Value.ToString()
            End Set
        End Property

        ''' <summary>
        ''' Display offset X.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), _
        CategoryAttribute("Layout"), _
        DescriptionAttribute("X offset of RichHelpTip display to be rendered."), _
        DefaultValue(0)> _
        Public Property DisplayOffsetX() As System.Web.UI.WebControls.Unit
            Get
                ' Only Value reaches showPopup, so the unit type itself is not passed.
                Dim offsetX As Object = ViewState.Item("DisplayOffsetX")
                If Not offsetX Is Nothing Then
                    Return DirectCast(offsetX, Unit)
                Else
                    Return Unit.Parse("0")
                End If
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ViewState.Item("DisplayOffsetX") = Value
            End Set
        End Property

        ''' <summary>
        ''' Display offset Y.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Y offset of RichHelpTip display to be rendered."), _
        DefaultValue(0), _
        CategoryAttribute("Layout")> _
        Public Property DisplayOffsetY() As System.Web.UI.WebControls.Unit
            Get
                Dim offsetY As Object = ViewState.Item("DisplayOffsetY")
                If Not offsetY Is Nothing Then
                    Return DirectCast(offsetY, Unit)
                Else
                    Return Unit.Parse("0")
                End If
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ViewState.Item("DisplayOffsetY") = Value
            End Set
        End Property

        ''' <summary>
        ''' Enable help display on F1 key press.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
        System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Display help when F1 key pressed in ControlToHelp."), _
        DefaultValue(GetType([Boolean]), "False")> _
        Public Property F1KeyDisplay() As Boolean
            Get
                ' Adds onhelp or an F1 onkeydown filter to ControlToHelp in OnPreRender, and
                ' removes both when False.
                Dim bln As Object = ViewState.Item("F1KeyDisplay")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("F1KeyDisplay") = Value
            End Set
        End Property

        ''' <summary>
        ''' CssClass Name of the FeedBack.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Css Class of Feedback."), _
         DefaultValue(GetType(String), "")> _
        Public Property FeedbackCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("FeedbackCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("FeedbackCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' CssStyle of the FeedBack.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Css Style of Feedback."), _
         DefaultValue(GetType(String), "")> _
        Public Property FeedbackCssStyle() As String
            Get
                ' For Right placement it is appended after the built-in relative shift; for Below
                ' and SetInCssStyle it is the only style on the feedback span.
                Dim value As String = DirectCast(ViewState.Item("FeedbackCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("FeedbackCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' The Element Location of the feedback link area.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
            DefaultValue(GetType([ElementLocation]), "Below"), _
        DescriptionAttribute("Break element for RichHelpTip sections.")> _
        Public Property FeedbackLocation() As ElementLocation
            Get
                ' None omits the feedback buttons and their handlers; Right renders them after the
                ' See Also heading, Below and SetInCssStyle after the links.
                Dim eType As String = CType(ViewState.Item("FeedbackLocation"), String)
                If Not eType Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(ElementLocation), eType), ElementLocation)
                Else
                    Return ElementLocation.Below
                End If
            End Get
            Set(ByVal Value As ElementLocation)
                ViewState.Item("FeedbackLocation") = Value.ToString()
            End Set
        End Property

        ''' <summary>
        ''' The No Title Text.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
               DefaultValue(GetType(String), "No"), _
                System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Text of Feedback No response.")> _
        Public Property FeedbackNoResponse() As String
            Get
                ' Caption of the No link button, assigned just before it renders.
                Dim action As String = DirectCast(ViewState.Item("FeedbackNoResponse"), String)
                If Not action Is Nothing Then
                    Return action
                End If
                Return "No"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("FeedbackNoResponse") = Value
            End Set
        End Property

        ''' <summary>
        ''' The FeedBack Title Text.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text Feedback title."), _
         DefaultValue(GetType(String), "Did this Help?")> _
        Public Property FeedbackTitleText() As String
            Get
                ' Written ahead of the two answer buttons inside the feedback span.
                Dim value As String = DirectCast(ViewState.Item("FeedbackTitleText"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return "Did this Help?"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("FeedbackTitleText") = Value
            End Set
        End Property

        ''' <summary>
        ''' The YesTitleText.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text of Feedback Yes response."), _
         DefaultValue(GetType(String), "Yes")> _
         Public Property FeedbackYesResponse() As String
            Get
                Dim action As String = DirectCast(ViewState.Item("FeedbackYesResponse"), String)
                If Not action Is Nothing Then
                    Return action
                End If
                Return "Yes"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("FeedbackYesResponse") = Value
            End Set
        End Property

        ''' <summary>
        ''' Display height.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Height of RichHelpTip display to be rendered."), _
        CategoryAttribute("Layout"), _
        DefaultValue(300)> _
        Public Property HeightDisplay() As System.Web.UI.WebControls.Unit
            Get
                ' The constructor sets 100 on every new instance, so this fallback of 300 is
                ' reached only when the entry is absent; only Value is written as the content
                ' div's Height attribute.
                Dim heightValue As Object = ViewState.Item("HeightDisplay")
                If Not heightValue Is Nothing Then
                    Return DirectCast(heightValue, Unit)
                Else
                    Return Unit.Parse("300")
                End If
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ViewState.Item("HeightDisplay") = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicates the Display Mode (Popup, Browser Window or Div) used to display the Help Tip.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Specifies what sort of method is used to display the RichHelpTip.</remarks>
        <System.ComponentModel.Bindable(True), _
        CategoryAttribute("Appearance"), _
        DescriptionAttribute("Display mode of the RichHelpTip."), _
        DefaultValue(GetType(DisplayMode), "0")> _
        Public Property HelpDisplayType() As DisplayMode
            Get
                ' Popup is the fallback, but OnPreRender switches to Div for any request not
                ' classified as BrowserType.IE.
                Dim action As String = DirectCast(ViewState.Item("HelpDisplayType"), String)
                If Not action Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(DisplayMode), action), DisplayMode)
                Else
                    Return DisplayMode.Popup
                End If

            End Get
            Set(ByVal Value As DisplayMode)
                ViewState.Item("HelpDisplayType") = Value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Specifies the Element type to break up sections of the Tip.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
        DefaultValue(GetType(SectionBreak), "P"), _
        DescriptionAttribute("Break element for RichHelpTip sections.")> _
        Public Property HelpSectionBreak() As SectionBreak
            Get
                ' P is the fallback; whichever member is chosen must also be an HtmlTextWriterTag
                ' member name for Render's parse to succeed.
                Dim eType As String = CType(ViewState.Item("HelpSectionBreak"), String)
                If Not eType Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(SectionBreak), eType), SectionBreak)
                Else
                    Return SectionBreak.P
                End If
            End Get
            Set(ByVal Value As SectionBreak)
                ViewState.Item("HelpSectionBreak") = Value.ToString()
            End Set
        End Property
        ''' <summary>
        ''' The Html used to display the Help Tip in the Body Div.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
           DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Html content of the Help Tip.")> _
        Public Property HelpTipHtml() As String
            Get
                ' Given in markup, it replaces the built-in title, text, image and link layout
                ' inside the content div and stops the XML file search; Render also assigns the
                ' XSLT output here.
                Dim value As String = DirectCast(ViewState.Item("HelpTipHtml"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("HelpTipHtml") = Value

            End Set
        End Property

        ''' <summary>
        ''' The CssClass of the content images.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
        System.ComponentModel.Bindable(True), _
         DefaultValue(GetType(String), ""), _
         DescriptionAttribute("Content images CssClass")> _
        Public Property ImageCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("ImageCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ImageCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssStyle of the content images.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
         DefaultValue(GetType(String), ""), _
         DescriptionAttribute("CssStyle of content images.")> _
        Public Property ImageCssStyle() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("ImageCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ImageCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' A collection of images to render in the Body div.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(HelpImageCollectionEditor), GetType(System.ComponentModel.Design.CollectionEditor)), NotifyParentPropertyAttribute(True), _
         PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Images() As HelpImageList
            Get

                ' Created on first read and tracked at once if tracking is on; SaveViewState
                ' stores it only when it holds at least one image.
                If Me._images Is Nothing Then
                    Me._images = New HelpImageList()

                    If MyBase.IsTrackingViewState Then
                        Me._images.TrackViewState()

                    End If
                End If

                Return Me._images
            End Get
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <NotifyParentProperty(True), CategoryAttribute("Style"), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), Description("The style to be applied Image content.")> _
        Public Overridable ReadOnly Property ImageStyle() As Style
            Get

                ' Created on read, so Render's reads of ImageStyle always get an object; converted
                ' to inline CSS when ImageCssStyle is empty.
                If _imageStyle Is Nothing Then
                    _imageStyle = New Style()

                    If IsTrackingViewState Then
                        DirectCast(_imageStyle, IStateManager).TrackViewState()

                    End If
                End If

                Return _imageStyle
            End Get
        End Property

        ''' <summary>
        ''' The ImageUrl of the help display Image Button.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor)), _
         System.ComponentModel.Bindable(True), _
        CategoryAttribute("Appearance"), _
        DescriptionAttribute("Url of image for help display image button."), _
        DefaultValue(GetType(String), "~images/help.gif")> _
        Public Property ImageUrl() As String
            Get
                ' The constructor sets ~/images/help2.gif, so this fallback is reached only when
                ' the entry is absent; an empty value leaves the Image show button without image
                ' or tooltip.
                Dim value As String = DirectCast(ViewState.Item("ImageUrl"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return "~images/help.gif"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ImageUrl") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssClass of the linked list content
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssClass of the Links.")> _
        Public Property LinkCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("LinkCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("LinkCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssStyle of the linked list content
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssStyle of the Links.")> _
        Public Property LinkCssStyle() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("LinkCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("LinkCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' A collection of names (as String) and links (as String) to be displayed in the RichHelpTip.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(LinkCollectionEditor), GetType(System.ComponentModel.Design.CollectionEditor)), NotifyParentPropertyAttribute(True), _
          PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Links() As LinkList
            Get
                ' Created on first read and tracked at once if tracking is on; SaveViewState
                ' stores it only when it holds at least one link, and the See Also heading appears
                ' only then.
                If Me._links Is Nothing Then
                    Me._links = New LinkList()
                    If MyBase.IsTrackingViewState Then
                        Me._links.TrackViewState()
                    End If
                End If

                Return Me._links
            End Get
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Head TitleStyle for the Displayed RichHelpTip</remarks>
        <NotifyParentPropertyAttribute(True), PersistenceMode(PersistenceMode.InnerProperty), _
         System.ComponentModel.Category("Style"), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content), _
         Description("The style to be applied to Links.")> _
        Public Overridable ReadOnly Property LinkStyle() As Style
            Get

                ' Same lazy creation as the other styles; its converted CSS and class style both
                ' the help links and the feedback buttons unless LinkCssStyle or LinkCssClass
                ' override them.
                If _linkStyle Is Nothing Then
                    _linkStyle = New Style()
                    If (IsTrackingViewState) Then
                        DirectCast(_linkStyle, IStateManager).TrackViewState()

                    End If
                End If
                Return _linkStyle
            End Get
        End Property

        ''' <summary>
        ''' Targets window for the links to be opened from.
        ''' </summary>
        ''' <remarks>The click script only applies when HelpDisplayType = Popup</remarks>
        <CategoryAttribute("Behaviour"), _
        System.CLSCompliant(False), _
        System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Name/Text List for the Links to display"), _
         DefaultValue(GetType(Target), "0")> _
        Public Property [LinkTarget]() As Target
            Get
                ' _blank is the fallback; the member name is written as each anchor's target, and
                ' in Popup mode it also chooses between a new window and navigating the parent
                ' page.
                Dim action As String = DirectCast(ViewState.Item("LinkTarget"), String)
                If Not action Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(Target), action), Target)
                Else
                    Return Target._blank
                End If

            End Get
            Set(ByVal Value As Target)
                ViewState.Item("LinkTarget") = Value.ToString
            End Set
        End Property

        ''' <summary>
        ''' The Links Title Text.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text of Link Title."), _
         DefaultValue(GetType(String), "See Also")> _
        Public Property LinkTitleText() As String
            Get
                ' Written as a span heading before the links, only when Links has entries.
                Dim value As String = DirectCast(ViewState.Item("LinkTitleText"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return "See Also"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("LinkTitleText") = Value
            End Set
        End Property

        ''' <summary>
        ''' Close the Help Tip on an onmouseout event, Only True if DisplayEvent is set to onmouseover
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
              DescriptionAttribute("Close Help display when the mouseout event fires when DisplayEvent=onmouseover."), _
              DefaultValue(GetType([Boolean]), "False"), _
              System.ComponentModel.Bindable(True)> _
        Public Property MouseOutClose() As Boolean
            Get
                ' Adds an onmouseout call to showPopup with event "blur" on the show button;
                ' Render does this only when DisplayEvent is onmouseover.
                Dim bln As Object = ViewState.Item("MouseOutClose")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("MouseOutClose") = Value
            End Set
        End Property

        ''' <summary>
        ''' Enables scroll bars on the popup body when the HelpBodyDiv height exceeds the PopupHeight.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Popup scrolling enabled."), _
        DefaultValue(GetType([Boolean]), "False")> _
        Public Property PopupScroll() As Boolean
            Get
                ' With Div display and a fixed height it adds overflow:auto to the content div; it
                ' is also written into the div's scroll attribute as yes or no.
                Dim bln As Object = ViewState.Item("PopupScroll")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("PopupScroll") = Value
            End Set
        End Property

        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), DefaultValue(BrowserType.IEdownlevel)> _
        Friend Property RequestBrowserType() As BrowserType
            Get
                ' Stored by member name in view state after detection on the first request; when
                ' unset the getter answers BrowserType.IE, and the value reaches the XSLT as the
                ' BrowserType parameter.
                Dim str As String = CType(ViewState.Item("RequestBrowserType"), String)
                If Not str Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(BrowserType), str), BrowserType)
                Else
                    Return BrowserType.IE
                End If
            End Get
            Set(ByVal Value As BrowserType)
                ViewState.Item("RequestBrowserType") = Value.ToString()
            End Set
        End Property
        ''' <summary>
        ''' CssClass of the Show Help Button
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssClass of Show Button.")> _
        Public Property ShowButtonCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("ShowButtonCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ShowButtonCssClass") = Value
            End Set
        End Property


        ''' <summary>
        ''' CssStyle of the Show Help Button
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("CssStyle of Close Button.")> _
        Public Property ShowButtonCssStyle() As String
            Get
                ' Written as the show button's style attribute; when set, ButtonStyle is not
                ' applied.
                Dim value As String = DirectCast(ViewState.Item("ShowButtonCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ShowButtonCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' Text of the Show Help ImageButton
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text of Show Button."), _
         DefaultValue(GetType(String), "Help")> _
        Public Property ShowButtonText() As String
            Get
                ' Caption of Button and Link show buttons, and the tooltip of the Image one.
                Dim value As String = DirectCast(ViewState.Item("ShowButtonText"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return "Help"
            End Get
            Set(ByVal Value As String)
                ViewState.Item("ShowButtonText") = Value
            End Set
        End Property

        ''' <summary>
        ''' The Help Button type.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Display mode of the RichHelpTip."), _
         DefaultValue(GetType(ButtonType), "Image")> _
        Public Property ShowButtonType() As ButtonType
            Get
                ' Image is the fallback; None renders no show button at all.
                Dim action As String = DirectCast(ViewState.Item("ShowButtonType"), String)
                If Not action Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(ButtonType), action), ButtonType)
                Else
                    Return ButtonType.Image
                End If

            End Get
            Set(ByVal Value As ButtonType)
                ViewState.Item("ShowButtonType") = Value.ToString
            End Set
        End Property

        ''' <summary>
        ''' The actual text rendered in the body element.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), _
        CategoryAttribute("Appearance"), _
         DefaultValue(GetType(String), ""), _
         DescriptionAttribute("Text of the Help Tip.")> _
        Public Property Text() As String
            Get
                ' Held by the child label, so the value lives in that label's view state, not this
                ' control's; EnsureChildControls makes the label exist even when markup sets Text
                ' before Init.
                EnsureChildControls()
                Return _helpText.Text
            End Get
            Set(ByVal Value As String)
                EnsureChildControls()
                _helpText.Text = Value
            End Set
        End Property
        ''' <summary>
        ''' The CssClass of the help body element
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text Css Class for the Help Tip.")> _
        Public Property TextCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("TextCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("TextCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssStyle of the help body element
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         DefaultValue(GetType(String), ""), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Text CssStyle for the Help Tip.")> _
        Public Property TextCssStyle() As String
            Get
                ' When set, the label's ControlStyle is reset at render, so TextStyle settings
                ' give way to this text.
                Dim value As String = DirectCast(ViewState.Item("TextCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("TextCssStyle") = Value
            End Set
        End Property



        ''' <summary>
        ''' A design time property to specify the style to be applied to the help text.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <DefaultValueAttribute(GetType([String]), Nothing), Description("The style of the help text"), PersistenceMode(PersistenceMode.InnerProperty), _
                 DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content), CategoryAttribute("Style"), _
                 NotifyParentPropertyAttribute(True), System.ComponentModel.Bindable(True)> _
        Public ReadOnly Property TextStyle() As Style
            Get
                ' Returns the child label's own ControlStyle, so changes made here are saved with
                ' the label and rendered by it directly.
                EnsureChildControls()
                Return _helpText.ControlStyle
            End Get
        End Property


        ''' <summary>
        ''' The Title of the help Tip.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <CategoryAttribute("Appearance"), _
        System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Title of the Help Tip."), _
         DefaultValueAttribute(GetType(String), "")> _
        Public Property Title() As String
            Get
                ' Also passed inside single quotes as the title argument of every showPopup call.
                Dim value As String = DirectCast(ViewState.Item("Title"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("Title") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssClass of the help title element
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
        System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Title CssClass for the Help Tip."), _
        DefaultValue(GetType(String), "")> _
        Public Property TitleCssClass() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("TitleCssClass"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("TitleCssClass") = Value
            End Set
        End Property

        ''' <summary>
        ''' The CssStyle of the help title element
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CategoryAttribute("Style"), _
         System.ComponentModel.Bindable(True), _
         DescriptionAttribute("Title CssStyle for the Help Tip."), _
         DefaultValue(GetType(String), "")> _
        Public Property TitleCssStyle() As String
            Get
                Dim value As String = DirectCast(ViewState.Item("TitleCssStyle"), String)
                If Not value Is Nothing Then
                    Return value
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("TitleCssStyle") = Value
            End Set
        End Property

        ''' <summary>
        ''' A design time property to specify the style to be applied to the Popup Title
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Head TitleStyle for the Displayed RichHelpTip</remarks>
        <NotifyParentPropertyAttribute(True), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content), _
         CategoryAttribute("Style"), Description("The style to be applied to the RichHelpTip Title.")> _
        Public Overridable ReadOnly Property TitleStyle() As Style
            Get

                ' Same lazy creation and tracking as the other styles; in the built-in layout it
                ' styles the TitleTag element unless TitleCssStyle is set.
                If _titleStyle Is Nothing Then
                    _titleStyle = New Style()

                    If IsTrackingViewState Then
                        DirectCast(_titleStyle, IStateManager).TrackViewState()
                    End If
                End If

                Return _titleStyle
            End Get
        End Property

        ''' <summary>
        ''' The Title Tag to be Rendered for the Css style.
        ''' </summary>
        ''' <remarks></remarks>
        <DescriptionAttribute("Tag Title Tag for the Help Tip."), _
        System.ComponentModel.Bindable(True), _
        CategoryAttribute("Appearance"), _
        DefaultValue(GetType(System.Web.UI.HtmlTextWriterTag), "H3")> _
        Public Property TitleTag() As System.Web.UI.HtmlTextWriterTag
            Get
                ' The constructor sets H3. In the built-in layout a tag whose name does not start
                ' with H is followed by a section break.
                Dim action As String = DirectCast(ViewState.Item("TitleTag"), String)
                If Not action Is Nothing Then
                    Return DirectCast([Enum].Parse(GetType(System.Web.UI.HtmlTextWriterTag), action), System.Web.UI.HtmlTextWriterTag)
                Else
                    Return HtmlTextWriterTag.H3
                End If

            End Get
            Set(ByVal Value As Global.System.Web.UI.HtmlTextWriterTag)
                ViewState.Item("TitleTag") = Value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Use the browsers user language prefrences.
        ''' </summary>
        ''' <remarks></remarks>
        <CategoryAttribute("Behaviour"), DescriptionAttribute("Use browser user language prefrence."), System.ComponentModel.Bindable(True), DefaultValue(GetType([Boolean]), "True")> _
        Public Property UseBrowserCulture() As Boolean
            Get
                ' True when unset: the browser's first language then chooses the config culture
                ' node and the culture-specific XML file names.
                Dim bln As Object = ViewState.Item("UseBrowserCulture")
                Return bln Is Nothing OrElse DirectCast(bln, Boolean)
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("UseBrowserCulture") = Value
            End Set
        End Property


        ''' <summary>
        ''' Enables the use of a config file to set properties.
        ''' </summary>
        ''' <remarks></remarks>
        <DefaultValue(GetType([Boolean]), "True"), _
        DescriptionAttribute("If the .config file is to be used to set properties."), _
        System.ComponentModel.Bindable(True), CategoryAttribute("Behaviour")> _
        Public Property UseConfig() As Boolean
            Get
                ' True when unset, so the folder search for the config file runs by default; with
                ' it on, Render leaves the CSS string properties out of the XSLT parameters.
                Dim bln As Object = ViewState.Item("UseConfig")
                Return bln Is Nothing OrElse DirectCast(bln, Boolean)
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("UseConfig") = Value
            End Set
        End Property
        ''' <summary>
        ''' True if the HTML markup is to be retreived by the Xml file.
        ''' </summary>
        ''' <remarks></remarks>
        <DefaultValueAttribute(GetType([Boolean]), "False")> _
        Friend Property UseXmlFile() As Boolean
            Get
                ' Recomputed in each OnPreRender from whether any inline content was given, and
                ' set to True in Render when an XML file URL resolves.
                Dim bln As Object = ViewState.Item("UseXmlFile")
                Return bln IsNot Nothing AndAlso DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("UseXmlFile") = Value
            End Set
        End Property
        ''' <summary>
        ''' True if xml content is to be validated.
        ''' </summary>
        <System.ComponentModel.Bindable(True), _
               DescriptionAttribute("if the Xml content is to be validated."), _
               CategoryAttribute("Behaviour"), _
        DefaultValue(GetType([Boolean]), "True")> _
        Public Property ValidateXml() As Boolean
            Get
                ' True when unset, so each loaded tip is checked against the embedded schema
                ' before the transform; problems are reported but do not stop rendering.
                Dim bln As Object = ViewState.Item("ValidateXml")
                Return bln Is Nothing OrElse DirectCast(bln, [Boolean])
            End Get
            Set(ByVal Value As Boolean)
                ViewState.Item("ValidateXml") = Value
            End Set
        End Property

        ''' <summary>
        ''' The display width.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Bindable(True), _
        DescriptionAttribute("Width of RichHelpTip display to be rendered."), _
        CategoryAttribute("Layout"), _
        DefaultValue(200)> _
        Public Property WidthDisplay() As System.Web.UI.WebControls.Unit
            Get
                ' The constructor sets 100 on every new instance, so this fallback of 200 is
                ' reached only when the entry is absent; only Value is written as the div's Width
                ' attribute.
                Dim widthValue As Object = ViewState.Item("WidthDisplay")
                If Not widthValue Is Nothing Then
                    Return DirectCast(widthValue, Unit)
                Else
                    Return Unit.Parse("200")
                End If
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ViewState.Item("WidthDisplay") = Value
            End Set
        End Property

        ''' <summary>
        ''' The children of the WindowFeatures attribute used to create the help browser.
        ''' </summary>
        ''' <remarks></remarks>
        <DescriptionAttribute("Window Features parameter for a new browser window if DisplayMode = Window."), _
               CategoryAttribute("Appearance"), _
         TypeConverterAttribute(GetType(ListConverter)), _
         System.ComponentModel.Bindable(True)> _
        Public Property WindowFeatures() As String()
            Get

                ' Stored as the array itself; an unset entry gives an empty array, which
                ' ShowScript joins to an empty string. Example: {resizable, scrollbars} becomes
                ' resizable,scrollbars.
                Dim values As Object = ViewState.Item("WindowFeatures")

                If Not values Is Nothing Then
                    Return DirectCast(values, String())
                Else
                    Return New String() {}
                End If
            End Get
            Set(ByVal value As String())
                ViewState.Item("WindowFeatures") = value
            End Set
        End Property
        ''' <summary>
        ''' Models the Url ConfigFileUrl of the Xml Config file. Must be set in a Server Side markup
        ''' if the HelpTip is on a UserControl.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor)), _
               DescriptionAttribute("Url of the XML file used for the help tip content."), _
               DefaultValueAttribute(GetType(String), ""), _
               System.ComponentModel.Bindable(True), _
               CategoryAttribute("Behaviour")> _
               Public Property XmlFileUrl() As String
            Get
                ' Takes priority over the XmlFileUrl appSetting; a resolved file is used whatever
                ' UseXmlFile was and switches it on.
                Dim url As String = DirectCast(ViewState.Item("XmlFileUrl"), String)
                If Not url Is Nothing Then
                    Return url
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("XmlFileUrl") = Value
            End Set
        End Property
        ''' <summary>
        ''' An Xml string used to set configuation. 
        ''' Formated to set values in a specific  XmlFile format.
        ''' </summary>
        ''' <remarks></remarks>
        <DefaultValue(GetType(String), ""), _
               CategoryAttribute("Appearance"), _
               System.ComponentModel.Bindable(True), _
               DescriptionAttribute("Xml string used to configure the help tip.")> _
        Public Property XmlHelpTip() As String
            Get
                ' Raw XML read in Render when no XML file applies; it must contain a RichHelpTip
                ' element whose id equals this control's ID.
                Dim str As String = DirectCast(ViewState.Item("XmlHelpTip"), String)
                If Not str Is Nothing Then
                    Return str
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("XmlHelpTip") = Value
            End Set
        End Property

        ''' <summary>
        ''' When set it must map to an existing file, which replaces the embedded default transform;
        ''' when empty the embedded transform is used.
        ''' </summary>
        <DescriptionAttribute("Url of the XSL file used to transform the help tip."), _
               System.ComponentModel.Bindable(True), _
               CategoryAttribute("Behaviour"), _
               EditorAttribute(GetType(UrlEditor), GetType(UITypeEditor)), _
               DefaultValueAttribute(GetType(String), "")> _
               Public Property XslFileUrl() As String
            Get
                Dim url As String = DirectCast(ViewState.Item("XslFileUrl"), String)
                If Not url Is Nothing Then
                    Return url
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState.Item("XslFileUrl") = Value
            End Set
        End Property

#Region "Public Delegates"
        ''' <summary>
        ''' Signature of HelpException handlers; the event args are built from the message text of
        ''' each reported problem.
        ''' </summary>
        Public Delegate Sub HelpExceptionEventHandler(ByVal sender As Object, ByVal e As RichHelpTipExceptionEventArgs)

        ''' <summary>
        ''' Signature of Response handlers; the event args carry the posted true or false answer.
        ''' </summary>
        Public Delegate Sub ResponseEventHandler(ByVal sender As Object, ByVal e As ResponseEventArgs)
#End Region
    End Class
End Namespace
