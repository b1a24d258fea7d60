' Shows a script-driven dialog box on a page and reports back which button was clicked and what
' text was typed. A Show call builds a client call to the page's messageBox object. That call is
' either kept as a startup script or wired into a target control's click attribute. In PreRender
' the theme is loaded from an XML file that is validated against an embedded schema. Only when
' Show has run does PreRender register the embedded script library and the per-instance init
' script. On postback the hidden field value "button|text" feeds ClickedButton, InputText and the
' Click event, while theme and shown state persist through view state.
Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Xml
Imports System.Xml.Schema

Namespace Web.UI

    ''' <summary>
    ''' The control writes no markup of its own; the dialog exists only as client objects created by
    ''' the registered scripts.
    ''' </summary>
    <ToolboxBitmap(GetType(MessageBox), "Ico.MessageBox.bmp"), Designer(GetType(MessageBoxDesigner))> _
    Public Class MessageBox
        Inherits WebControl
        Implements IPostBackDataHandler, INamingContainer

        Const DEMO_FACTOR As Integer = 6
        Const DEMO_TITLE As String = "Demo Title"
        Const DEMO_MESSAGE As String = "This is a demo version. Please register to obtain the full version at <a href=""http://register.example/"" target=""_blank"">http://register.example/</a>"
        Const DEMO_MESSAGE_PLAIN As String = "This is a demo version. Please register to obtain the full version at http://register.example/"

        Const CLASSES_SCRIPT As String = "mbClassesScript"
        Const INIT_SCRIPT As String = "mbInitScript"

        ''' <summary>
        ''' These defaults fill the arguments that the shorter Show overloads leave out.
        ''' </summary>
        Dim _DefaultCaption As String = "Title"
        Dim _DefaultPostbackOption As Integer = 0
        Dim _DefaultIcon As String = ""
        Dim _DefaultX As Integer = 0
        Dim _DefaultY As Integer = 0
        Dim _ThemeConfigurationFile As String = "MBThemes.xml"

        <Category("Appearance"), Browsable(True)> Public Property DefaultCaption() As String
            Get
                Return _DefaultCaption
            End Get
            Set(ByVal Value As String)
                _DefaultCaption = Value
            End Set
        End Property

        ''' <summary>
        ''' The value is stored as an Integer and converted to and from the enum implicitly, which
        ''' compiles only with Option Strict Off.
        ''' </summary>
        <Category("Appearance"), Browsable(True)> Public Property DefaultPostbackOption() As MessageBoxPostbackOptions
            Get
                Return _DefaultPostbackOption
            End Get
            Set(ByVal Value As MessageBoxPostbackOptions)
                _DefaultPostbackOption = Value
            End Set
        End Property

        <Category("Appearance"), Browsable(True), Editor(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DefaultIcon() As String
            Get
                Return _DefaultIcon
            End Get
            Set(ByVal Value As String)
                _DefaultIcon = Value
            End Set
        End Property

        <Category("Appearance"), Browsable(True)> Public Property DefaultX() As Integer
            Get
                Return _DefaultX
            End Get
            Set(ByVal Value As Integer)
                _DefaultX = Value
            End Set
        End Property

        <Category("Appearance"), Browsable(True)> Public Property DefaultY() As Integer
            Get
                Return _DefaultY
            End Get
            Set(ByVal Value As Integer)
                _DefaultY = Value
            End Set
        End Property

        ''' <summary>
        ''' PreRender reloads the theme under this name on every request; an empty name skips the
        ''' reload and keeps the current Theme.
        ''' </summary>
        <Category("Appearance"), Browsable(True)> Public Property ThemeName() As String
            Get
                Return _ThemeName
            End Get
            Set(ByVal Value As String)
                _ThemeName = Value
            End Set
        End Property

        ''' <summary>
        ''' GetTheme turns this value into a server path: an absolute URI is reduced to its local
        ''' path and then mapped, and anything else is mapped as given.
        ''' </summary>
        <Category("Appearance"), Browsable(True), Editor(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property ThemeConfigurationFile() As String
            Get
                Return _ThemeConfigurationFile
            End Get
            Set(ByVal Value As String)
                _ThemeConfigurationFile = Value
            End Set
        End Property

        ''' <summary>
        ''' This is parsed anew from the posted value on each read and is ButtonUndefined when
        ''' nothing usable was posted.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property ClickedButton() As MessageBoxButtons
            Get
                Return GetReturnedButton(_ReturnValue)
            End Get
        End Property


        ''' <summary>
        ''' Everything after the first "|" is returned, so a posted "2|a|b" gives "a|b".
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property InputText() As String
            Get
                Return GetReturnedText(_ReturnValue)
            End Get
        End Property

        ''' <summary>
        ''' PreRender overwrites whatever is assigned here whenever ThemeName and
        ''' ThemeConfigurationFile are both non-empty.
        ''' </summary>
        Dim _Theme As MessageBoxTheme
        <Browsable(False)> Public Property Theme() As MessageBoxTheme
            Get
                Return _Theme
            End Get
            Set(ByVal Value As MessageBoxTheme)
                _Theme = Value
            End Set
        End Property

        Dim _InteractiveDesigner As Boolean = True

        <Browsable(True), Category("Misc")> Public Property InteractiveDesigner() As Boolean
            Get
                Return _InteractiveDesigner
            End Get
            Set(ByVal Value As Boolean)
                _InteractiveDesigner = Value
            End Set
        End Property

        ''' <summary>
        ''' This is passed as the fourth argument of the client messageBox constructor.
        ''' </summary>
        Dim _Centered As Boolean = True
        <DefaultValue(True)> Public Property Centered() As Boolean
            Get
                Return _Centered

            End Get
            Set(ByVal Value As Boolean)
                _Centered = Value
            End Set
        End Property

        '---------------------------------------------------------
        'handling post backs
        '---------------------------------------------------------
        Public Event Click(ByVal Sender As Object, ByVal e As ClickEventArgs)
        Protected Overridable Sub OnClick(ByVal e As ClickEventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>
        ''' The page calls this only when LoadPostData returned True; Click is raised only if the
        ''' button part parsed, so "3|hello" raises Click with button 3.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements System.Web.UI.IPostBackDataHandler.RaisePostDataChangedEvent

            Dim b As MessageBoxButtons
            b = ClickedButton
            If b <> MessageBoxButtons.ButtonUndefined Then
                OnClick(New ClickEventArgs(b))
            End If
        End Sub

        ''' <summary>
        ''' A missing or empty field returns False and suppresses the change event. Any non-empty
        ''' value counts as changed, so every postback that carries a value raises Click.
        ''' </summary>
        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements System.Web.UI.IPostBackDataHandler.LoadPostData
            If postCollection(postDataKey) <> "" Then
                _ReturnValue = postCollection(postDataKey)
                Return True
            Else
                _ReturnValue = ""
                Return False
            End If
        End Function

        '---------------------------------------------------------

        Dim _PopupScript As String = ""
        ''' <summary>
        ''' This holds the raw posted value in the form "buttonCode|inputText".
        ''' </summary>
        Dim _ReturnValue As String = ""
        ''' <summary>
        ''' Show sets this flag, and it decides in PreRender whether any script is registered; it is
        ''' also saved in view state.
        ''' </summary>
        Dim _Show As Boolean = False

        Dim _ThemeName As String = "WinXP"

        ''' <summary>
        ''' A placeholder theme is created here so Theme is not Nothing before PreRender loads the
        ''' configured one.
        ''' </summary>
        Public Sub New()
            _Theme = CreateTheme("Undefined")
            _Theme.Parent = Me

            AddHandler Me.PreRender, AddressOf MessageBox_PreRender
            AddHandler Me.Init, AddressOf MessageBox_Init
        End Sub

        Public Sub Show(ByVal [Text] As String)
            ' All the shorter overloads funnel into the eleven-argument Show, which supplies the
            ' defaults.
            Show([Text], _DefaultCaption, Nothing)
        End Sub
        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal [Control] As Control)
            Show([Text], _DefaultCaption, [Control])
        End Sub
        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal Caption As String)
            Show([Text], Caption, Nothing)
        End Sub

        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal Caption As String, ByVal [Control] As Control)
            ' The default call uses ElementButton3, the DHTML modal style, an empty unmasked input
            ' and the Default* position and icon.
            Show([Text], Caption, MessageBoxDisplayElements.ElementButton3, _
                MessageBoxDisplayStyle.DisplayDHTMLModal, _
                DefaultPostbackOption, _
                "", False, _DefaultX, _DefaultY, _DefaultIcon, [Control])
        End Sub
        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal Caption As String, _
            ByVal DisplayElements As MessageBoxDisplayElements, _
            ByVal DisplayStyle As MessageBoxDisplayStyle, _
            ByVal PostbackOptions As MessageBoxPostbackOptions, _
            ByVal DefaultInputValue As String, _
            ByVal IsMaskedInput As Boolean)
            Show([Text], _
                Caption, _
                DisplayElements, _
                DisplayStyle, _
                PostbackOptions, _
                DefaultInputValue, _
                IsMaskedInput, _
                Nothing)
        End Sub
        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal Caption As String, _
            ByVal DisplayElements As MessageBoxDisplayElements, _
            ByVal DisplayStyle As MessageBoxDisplayStyle, _
            ByVal PostbackOptions As MessageBoxPostbackOptions, _
            ByVal DefaultInputValue As String, _
            ByVal IsMaskedInput As Boolean, _
            ByVal [Control] As Control)
            Show([Text], _
                Caption, _
                DisplayElements, _
                DisplayStyle, _
                PostbackOptions, _
                DefaultInputValue, _
                IsMaskedInput, _
                _DefaultX, _
                _DefaultY, _
                _DefaultIcon, _
                [Control])
        End Sub
        '---------------
        Public Sub Show(ByVal [Text] As String, ByVal Caption As String, _
            ByVal DisplayElements As MessageBoxDisplayElements, _
            ByVal DisplayStyle As MessageBoxDisplayStyle, _
            ByVal PostbackOptions As MessageBoxPostbackOptions, _
            ByVal DefaultInputValue As String, _
            ByVal IsMaskedInput As Boolean, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByVal IconPath As String, _
            ByVal [Control] As Control)
            ' The result has the form
            ' m_<ClientID>.show('text',elements,'caption',style,postback,'input',masked,x,y,'icon',targetElID,'<UniqueID>').
            ' The targetElID token is replaced below depending on whether a target control was
            ' given.
            Dim sb As New StringBuilder

            sb.Append("m_")
            sb.Append(Me.ClientID)
            sb.Append(".show(")

            sb.Append("'")
            ' The HTML flag is true for every style except DisplayBrowserDefault, so line breaks
            ' become <br /> for DHTML dialogs and \r\n escapes for the browser's native box.
            sb.Append(FormatMessageForJS([Text], (DisplayStyle <> MessageBoxDisplayStyle.DisplayBrowserDefault)))
            sb.Append("',")
            sb.Append(CInt(DisplayElements))
            sb.Append(",'")
            sb.Append(FormatMessageForJS(Caption, (DisplayStyle <> MessageBoxDisplayStyle.DisplayBrowserDefault)))
            sb.Append("',")
            sb.Append(CInt(DisplayStyle))
            sb.Append(",")
            sb.Append(CInt(PostbackOptions))
            sb.Append(",'")
            sb.Append(FormatMessageForJS(DefaultInputValue, (DisplayStyle <> MessageBoxDisplayStyle.DisplayBrowserDefault)))
            sb.Append("',")
            ' The flag is written as a JavaScript boolean literal, not as .NET's "True"/"False".
            sb.Append(If(IsMaskedInput = False, "false", "true"))
            sb.Append(",")
            sb.Append(X)
            sb.Append(",")
            sb.Append(Y)
            sb.Append(",'")
            sb.Append(FormatMessageForJS(IconPath, (DisplayStyle <> MessageBoxDisplayStyle.DisplayBrowserDefault)))
            sb.Append("',targetElID,'")
            sb.Append(Me.UniqueID)
            sb.Append("');")


            ' Without a target the call becomes a startup script that opens the box on page load.
            ' Each Show call replaces _PopupScript, so only the last call in a request is emitted.
            If [Control] Is Nothing Then
                _PopupScript = "<SCRIPT>" & sb.ToString.Replace("targetElID", "null") & "</SCRIPT>"
            Else
                Dim objAttr As System.Web.UI.AttributeCollection = Nothing
                If TypeOf ([Control]) Is System.Web.UI.WebControls.WebControl Then
                    Try
                        objAttr = CType([Control], System.Web.UI.WebControls.WebControl).Attributes
                    Catch
                        Throw New Exception("Target control must have ""Attributes"" collection.")
                    End Try
                ElseIf TypeOf ([Control]) Is HtmlControl Then
                    Try
                        objAttr = CType([Control], HtmlControl).Attributes
                    Catch
                        Throw New Exception("Target control must have ""Attributes"" collection.")
                    End Try
                Else
                    Throw New Exception("MessageBox can only attach to objects inherited either from HTMLControl or System.Web.UI.WebControls.WebControl base classes.")
                End If
                ' The onclick handler stops the event from bubbling and opens the box with the
                ' control's UniqueID as target. It then returns false so the control's own click
                ' action, such as a submit, does not run.
                objAttr.Add("OnClick", "event.cancelBubble = true;" & sb.ToString.Replace("targetElID", "'" & [Control].UniqueID & "'") & "return false;")
            End If
            ' Both branches set the flag, so PreRender registers the library even when the call
            ' only lives in a control attribute.
            _Show = True
        End Sub

        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        End Sub

        ''' <summary>
        ''' The theme is re-read from the file on each request before registration, because
        ''' GetInitString needs Theme to emit its JavaScript.
        ''' </summary>
        Private Sub MessageBox_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            If ThemeName <> "" AndAlso ThemeConfigurationFile <> "" Then
                Theme = GetTheme(ThemeName, ThemeConfigurationFile)
            End If

            If _Show Then
                RegisterMessageBoxCommonScripts()
            End If
        End Sub

        Public Function CreateTheme(ByVal ThemeName As String) As MessageBoxTheme
            Return New MessageBoxTheme(ThemeName, Me)
        End Function

        ''' <summary>
        ''' The file is read twice. First a validating reader streams it against the embedded
        ''' schema, and ValidationCallBack throws on the first problem. Then an XmlDocument loads it
        ''' to select the theme.
        ''' </summary>
        Public Function GetTheme(ByVal ThemeName As String, ByVal ThemeConfigurationFile As String) As MessageBoxTheme
            Dim x As New XmlDocument
            Dim ret As MessageBoxTheme = Nothing
            Dim xr As XmlTextReader = Nothing
            Dim osc As XmlSchemaCollection = Nothing
            Dim xr2 As XmlTextReader = Nothing
            Dim xvr As XmlValidatingReader = Nothing
            Dim xsdstrm As Stream = Nothing

            ' With no resolver, DTDs and other external resources referenced by the theme file are
            ' not fetched when it is loaded below. The validating pass keeps the readers' resolvers:
            ' without one it takes no schema from its collection and reports every element.
            x.XmlResolver = Nothing

            Dim themeFile As String
            ' A missing Context means the design surface, where the path is used without mapping.
            If Not (Context Is Nothing) Then
                'web
                Try
                    ' The Uri constructor throws on a relative path, so the catch maps the raw
                    ' value instead.
                    Dim u As New Uri(ThemeConfigurationFile)
                    themeFile = Page.MapPath(u.LocalPath)
                Catch
                    themeFile = Page.MapPath(ThemeConfigurationFile)
                End Try
            Else
                'image
                themeFile = ThemeConfigurationFile
            End If

            Try
                ' GetResource returns Nothing when the resource is absent, and the XmlTextReader
                ' constructor then throws into the catch below.
                xsdstrm = GetResource("MessageBoxThemes.xsd")
                xr = New XmlTextReader(xsdstrm)
                osc = New XmlSchemaCollection
                AddHandler osc.ValidationEventHandler, New ValidationEventHandler(AddressOf ValidationCallBack)
                ' Schema errors also go through ValidationCallBack and so become exceptions.
                osc.Add(Nothing, xr)

                xr2 = New XmlTextReader(themeFile)
                xvr = New XmlValidatingReader(xr2)
                xvr.ValidationType = ValidationType.Schema
                xvr.Schemas.Add(osc)

                AddHandler xvr.ValidationEventHandler, New ValidationEventHandler(AddressOf ValidationCallBack)

                ' The empty loop only drives the reader through the whole file so that validation
                ' runs.
                While xvr.Read
                End While
                xvr.Close()
                xr2.Close()
                xr.Close()
                xsdstrm.Close()


                x.Load(themeFile)

                Dim ed As XmlNode = Nothing
                Dim ThemeExists As Boolean = False

                Dim l1 As XmlNode
                ' Names are compared case-insensitively and the first match wins; a theme element
                ' without a Name attribute throws here.
                For Each l1 In x.SelectNodes("/MessageBoxThemes/MessageBoxTheme")
                    If l1.Attributes("Name").Value.ToLower = ThemeName.ToLower Then
                        ThemeExists = True
                        ed = l1
                        Exit For
                    End If
                Next
                If Not (ThemeExists) Then
                    Throw New Exception(String.Format("Theme named '{0}' was not found in '{1}'", ThemeName, ThemeConfigurationFile))
                End If


                ret = New MessageBoxTheme(ThemeName, Me)

                ' A missing button node is not an error, because InitButton then initialises that
                ' button with all values Nothing.
                InitButton(ed.SelectSingleNode("MessageBoxButtons/Button1"), ret.Button1)
                InitButton(ed.SelectSingleNode("MessageBoxButtons/Button2"), ret.Button2)
                InitButton(ed.SelectSingleNode("MessageBoxButtons/Button3"), ret.Button3)
                InitButton(ed.SelectSingleNode("MessageBoxButtons/Button4"), ret.Button4)
                InitButton(ed.SelectSingleNode("MessageBoxButtons/ButtonClose"), ret.ButtonClose)

                ' Unlike the buttons, these six nodes and their CssClass attributes are required;
                ' a missing one throws and is wrapped below.
                ret.BodyClass = ed.SelectSingleNode("Body").Attributes("CssClass").Value
                ret.ButtonsAreaClass = ed.SelectSingleNode("ButtonsArea").Attributes("CssClass").Value
                ret.InputBoxAreaClass = ed.SelectSingleNode("InputBoxArea").Attributes("CssClass").Value
                ret.InputBoxClass = ed.SelectSingleNode("InputBox").Attributes("CssClass").Value
                ret.MessageClass = ed.SelectSingleNode("Message").Attributes("CssClass").Value
                ret.TitleClass = ed.SelectSingleNode("Title").Attributes("CssClass").Value


                Return ret

            Catch ex As Exception
                ' Readers are closed in reverse order of opening. Every failure, including an
                ' unknown theme name, is rethrown with the file name and the original as inner
                ' exception.
                If Not (xvr Is Nothing) Then
                    xvr.Close()
                End If
                If Not (xr2 Is Nothing) Then
                    xr2.Close()
                End If
                If Not (xr Is Nothing) Then
                    xr.Close()
                End If
                If Not (xsdstrm Is Nothing) Then
                    xsdstrm.Close()
                End If
                Throw New Exception("Error occured while processing theme file '" & ThemeConfigurationFile & "'", ex)
            End Try


        End Function

        ''' <summary>
        ''' Builds the startup block: the theme's JavaScript, then the messageBox constructor, then
        ''' the dialog element appended to document.forms[0], so the page must contain a form.
        ''' </summary>
        Private Function GetInitString() As String
            Dim sb As New StringBuilder

            If Theme Is Nothing Then
                Throw New Exception("Theme is not defined!")
            End If

            sb.Append("<SCRIPT>" & vbNewLine)

            sb.Append(Theme.GetThemeJS)

            sb.Append(vbNewLine)

            sb.Append("var m_")
            sb.Append(Me.ClientID)
            sb.Append(" = new messageBox('")
            sb.Append(Me.ClientID)
            sb.Append("', ")
            ' Only Unit.Value is written and the unit type is dropped, so an unset Width or Height
            ' gives 0.
            sb.Append([Width].Value.ToString)
            sb.Append(", ")
            sb.Append([Height].Value.ToString)

            sb.Append(", ")
            sb.Append(If(Centered = False, "false", "true"))

            sb.Append(", ")
            ' The theme id is written without quotes, so it lands in the script as a bare token.
            sb.Append(Theme.UniqueThemeID)

            sb.Append(");")
            sb.Append(vbNewLine)

            sb.Append("document.forms[0].appendChild(m_")
            sb.Append(Me.ClientID)
            sb.Append(".el);")
            sb.Append(vbNewLine)

            sb.Append("</SCRIPT>" & vbNewLine)

            Return sb.ToString
        End Function

        Private Function GetRandomNumber() As Integer
            Dim r As New Random(CInt(DateTime.Now.Ticks And Integer.MaxValue))

            Return r.Next(1, 6)
        End Function

        ''' <summary>
        ''' Splitting into at most two parts keeps any further "|" in the text; a value without "|"
        ''' hits an index error, which is returned as "".
        ''' </summary>
        Private Function GetReturnedText(ByVal ReturnedValue As String) As String
            Try
                GetReturnedText = ReturnedValue.Split(New Char() {"|"c}, 2)(1)
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' An empty or non-numeric first part gives ButtonUndefined. The cast has no range check,
        ''' so "9|x" yields 9 whether or not the enum defines it.
        ''' </summary>
        Private Function GetReturnedButton(ByVal ReturnedValue As String) As MessageBoxButtons
            Try
                GetReturnedButton = CType(Int32.Parse(ReturnedValue.Split("|"c)(0)), MessageBoxButtons)
            Catch
                Return MessageBoxButtons.ButtonUndefined
            End Try
        End Function

        ''' <summary>
        ''' Builds text for a single-quoted JavaScript literal. A Nothing input throws, so callers
        ''' must pass strings, even empty ones.
        ''' </summary>
        Private Function FormatMessageForJS(ByVal Input As String, ByVal isHTML As Boolean) As String
            ' Turning an existing \' back into ' first means pre-escaped input is not escaped
            ' twice: "a\'b" becomes "a'b" and ends as "a\'b".
            Input = Input.Replace("\'", "'")

            ' Backslashes are doubled before quotes are escaped, so the backslashes added for
            ' quotes are not doubled: "it's" becomes "it\'s".
            Input = Input.Replace("\", "\\")
            Input = Input.Replace("'", "\'")
            ' Writing "<" as \x3C stops a "</script>" inside the text from closing the surrounding
            ' SCRIPT block.
            Input = Input.Replace("<", "\x3C")
            ' U+2028 and U+2029 end lines inside JavaScript string literals, so they are written
            ' as escapes.
            Input = Input.Replace(ChrW(&H2028), "\u2028")
            Input = Input.Replace(ChrW(&H2029), "\u2029")

            If isHTML Then
                ' CRLF is replaced before lone LF and CR so that one Windows line break yields one
                ' break, not two.
                Input = Input.Replace(vbNewLine, "<br />")
                Input = Input.Replace(vbLf, "<br />")
                Input = Input.Replace(vbCr, "<br />")
            Else
                Input = Input.Replace(vbNewLine, "\r\n")
                Input = Input.Replace(vbLf, "\r\n")
                Input = Input.Replace(vbCr, "\r\n")
            End If

            Return Input
        End Function

        ''' <summary>
        ''' Every warning or error raised during theme validation aborts the load through this
        ''' exception.
        ''' </summary>
        Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)
            Throw New Exception("Error in message box theme configuration file.", e.Exception)
        End Sub

        ''' <summary>
        ''' Attributes missing from the node are passed on as Nothing, and a missing node sets all
        ''' five values to Nothing.
        ''' </summary>
        Private Sub InitButton(ByVal n As XmlNode, ByVal b As MessageBoxThemeButton)
            Dim t, i, io, id, cn As String
            t = Nothing
            i = Nothing
            io = Nothing
            id = Nothing
            cn = Nothing

            If n Is Nothing Then
                b.Init(Nothing, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            If Not (n.Attributes("Text") Is Nothing) Then
                t = n.Attributes("Text").Value
            End If
            If Not (n.Attributes("Image") Is Nothing) Then
                i = n.Attributes("Image").Value
            End If
            If Not (n.Attributes("ImageOver") Is Nothing) Then
                io = n.Attributes("ImageOver").Value
            End If
            If Not (n.Attributes("ImageDown") Is Nothing) Then
                id = n.Attributes("ImageDown").Value
            End If
            If Not (n.Attributes("ClassName") Is Nothing) Then
                cn = n.Attributes("ClassName").Value
            End If

            b.Init(t, i, io, id, cn)
        End Sub

        Private Function GetResource(ByVal Resource As String) As Stream
            ' Resource names are prefixed with the namespace path they are embedded under.
            Return Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("MimeVex.Web.UI.Resource.MessageBox." & Resource)
        End Function

        Private Function GetResourceString(ByVal Resource As String) As String
            Dim sr As New StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("MimeVex.Web.UI.Resource.MessageBox." & Resource))
            Dim ret As String
            ret = sr.ReadToEnd
            sr.Close()
            Return ret
        End Function

        Private Sub RegisterMessageBoxCommonScripts()
            ' The client script writes its "button|text" result into this hidden field, which
            ' LoadPostData reads under the same UniqueID.
            Page.RegisterHiddenField(Me.UniqueID, "")

            ' The return value is unused; the call only makes the page emit its postback script,
            ' which the client code can call.
            Page.GetPostBackEventReference(Me)

            Dim sb As New StringBuilder

            sb.Append(GetResourceString("browser.js"))
            sb.Append(vbNewLine)
            sb.Append(GetResourceString("button.js"))
            sb.Append(vbNewLine)
            sb.Append(GetResourceString("theme.js"))
            sb.Append(vbNewLine)
            sb.Append(GetResourceString("messagebox.js"))
            sb.Append(vbNewLine)
            sb.Append(GetResourceString("global.js"))
            sb.Append(vbNewLine)

            ' The library block uses one key per page, so several message boxes share one copy of
            ' the scripts.
            If Not Page.IsClientScriptBlockRegistered(CLASSES_SCRIPT) Then
                Page.RegisterClientScriptBlock(CLASSES_SCRIPT, sb.ToString)
            End If

            Dim ps As New StringBuilder

            ps.Append(GetInitString)

            ps.Append(_PopupScript)

            ' Init and popup scripts use a key per ClientID, so each instance gets its own
            ' constructor and its pending show call.
            If Not Page.IsStartupScriptRegistered(INIT_SCRIPT & "_" & Me.ClientID) Then
                Page.RegisterStartupScript(INIT_SCRIPT & "_" & Me.ClientID, ps.ToString)
            End If

        End Sub

        ''' <summary>
        ''' Each value falls back to its field default when it is absent: "WinXP", "MBThemes.xml"
        ''' and False.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            If Not (ViewState(UniqueID.ToString & ".ThemeName") Is Nothing) Then
                _ThemeName = CType(ViewState(UniqueID.ToString & ".ThemeName"), String)
            Else
                _ThemeName = "WinXP"
            End If

            Dim t As MessageBoxTheme = Nothing
            ' A stored theme is reused and gets Parent set again. Only when none is stored is the
            ' theme loaded from the file, using the configuration path the field holds at that
            ' moment.
            If Not (ViewState(UniqueID.ToString & ".Theme") Is Nothing) Then
                t = CType(ViewState(UniqueID.ToString & ".Theme"), MessageBoxTheme)
                t.Parent = Me
            ElseIf ThemeName <> "" AndAlso ThemeConfigurationFile <> "" Then
                t = GetTheme(ThemeName, ThemeConfigurationFile)
                t.Parent = Me
            End If
            _Theme = t

            If Not (ViewState(UniqueID.ToString & ".ThemeConfigurationFile") Is Nothing) Then
                _ThemeConfigurationFile = CType(ViewState(UniqueID.ToString & ".ThemeConfigurationFile"), String)
            Else
                _ThemeConfigurationFile = "MBThemes.xml"
            End If

            If Not (ViewState(UniqueID.ToString & ".Show") Is Nothing) Then
                _Show = CType(ViewState(UniqueID.ToString & ".Show"), Boolean)
            Else
                _Show = False
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These values are written into the control's own ViewState before the base call saves
            ' it, so they travel in the returned state.
            ViewState(UniqueID.ToString & ".ThemeName") = _ThemeName
            ViewState(UniqueID.ToString & ".Theme") = _Theme
            ViewState(UniqueID.ToString & ".ThemeConfigurationFile") = _ThemeConfigurationFile
            ViewState(UniqueID.ToString & ".Show") = _Show

            Return MyBase.SaveViewState()
        End Function

        Private Sub MessageBox_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub
    End Class

End Namespace
