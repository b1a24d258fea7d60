' Renders a button or link that opens UploadDialog.aspx in a popup window and passes the dialog
' its settings through server-side state. The dialog targets either a TextBox named by
' ControlToFill or a client-side function named by ReturnFunction. That target's client ID or
' function name becomes both the Id query value and the suffix of the storage key. OnPreRender
' finds the TextBox and wires its client events. Render then builds the URL and click script,
' calls RegisterSession to store a Hashtable of the dialog options in Session or Application and
' in the Cache, and writes the markup. The Link and JavascriptLink getters and the ReturnFunction
' setter also store the settings, so they need a live HttpContext with session state.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Resources
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    ''' <summary>
    ''' Inherits Literal so that a non-empty Text becomes the caption of an anchor; otherwise an
    ''' input button shows Value. The toolbox markup starts with an empty ControlToFill, so either
    ''' it or ReturnFunction must be set before prerender.
    ''' </summary>
    <ToolboxData("<{0}:UploadDialogButton ControlToFill='' runat=server></{0}:UploadDialogButton>"), _
    ToolboxBitmap(GetType(UploadDialogButton), "Ico.UploadDialogButton.bmp"), _
    Designer(GetType(UploadDialogButtonDesigner))> _
    Public Class UploadDialogButton
        Inherits Literal

        Private _allowCreateDirectory As Boolean
        Private _allowDelete As Boolean
        Private _allowEdit As Boolean
        Private _allowEditTextBox As Boolean
        Private _allowRename As Boolean
        Private _controlToFill As String
        Private _cssClass As String
        Private _cultureKey As String
        Private _demoMode As Boolean
        Private _showExceptions As Boolean
        Private _showUploadFirst As Boolean
        ''' <summary>
        ''' The TextBox found from ControlToFill during OnPreRender. It stays Nothing for a pure
        ''' ReturnFunction target, and Render, RegisterSession and PreselectedFile read it
        ''' afterwards.
        ''' </summary>
        Private _tb As TextBox
        Private _useRelativePaths As Boolean
        ''' <summary>
        ''' Created on the first message lookup and reused for later lookups by this instance.
        ''' </summary>
        Private m_ResourceManager As ResourceManager

        ''' <summary>
        ''' Registered as the removal callback for ReturnFunction cache entries. It takes no action,
        ''' so an expired or evicted entry is simply gone.
        ''' </summary>
        Private Shared Sub CacheRemoved(ByVal key As String, ByVal value As Object, ByVal reason As CacheItemRemovedReason)
        End Sub

        ''' <summary>
        ''' Fills the {0} to {2} placeholders of a System.Web message template with the three
        ''' arguments. Returns Nothing when the key is not found, and the HttpException in
        ''' OnPreRender is then built with a Nothing message.
        ''' </summary>
        Private Function FormatResourceString(ByVal key As String, ByVal arg0 As String, ByVal arg1 As String, ByVal arg2 As String) As String
            Dim resourceStringFromResourceManager As String = GetResourceStringFromResourceManager(key)
            If resourceStringFromResourceManager Is Nothing Then
                Return Nothing
            End If
            Return String.Format(resourceStringFromResourceManager, arg0, arg1, arg2)
        End Function

        ''' <summary>
        ''' The result is placed inside a single-quoted JavaScript string in the onClick handler, so
        ''' any apostrophe left by UrlEncode is turned into %27. For example, O'Neil.jpg cannot end
        ''' that string early. Null or empty input yields an empty value.
        ''' </summary>
        Private Shared Function EncodeQueryValue(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            End If
            Return HttpUtility.UrlEncode(value).Replace("'", "%27")
        End Function

        Private Function GetResourceStringFromResourceManager(ByVal key As String) As String
            If Me.m_ResourceManager Is Nothing Then
                ' Uses base name System.Web in the assembly that holds HttpRuntime, so keys such
                ' as Validator_control_not_found come from the framework's own messages.
                Me.m_ResourceManager = New ResourceManager("System.Web", GetType(HttpRuntime).Module.Assembly)
                If Me.m_ResourceManager Is Nothing Then
                    Return Nothing
                End If
            End If
            ' Passing Nothing as the culture looks the string up for the current UI culture.
            Return Me.m_ResourceManager.GetString(key, Nothing)
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            ' At least one target is required. With neither ReturnFunction nor ControlToFill set
            ' there is nothing to fill or call back, so rendering stops with an HttpException.
            If String.IsNullOrEmpty(Me._returnFunction) AndAlso String.IsNullOrEmpty(Me._controlToFill) Then
                Throw New HttpException(FormatResourceString("Validator_control_not_found", Me.ControlToFill, "ControlToFill", Me.ID))
            End If

            If Not String.IsNullOrEmpty(Me._controlToFill) Then
                ' Searches the page's naming container first and then the parent's, so a TextBox
                ' beside this button inside a template or user control is also found. Because of
                ' the CType cast, a found control of another type raises InvalidCastException
                ' rather than the not-found message.
                Me._tb = CType(Me.Page.FindControl(Me._controlToFill), TextBox)
                If Me._tb Is Nothing Then
                    Me._tb = CType(Me.Parent.FindControl(Me._controlToFill), TextBox)
                    If Me._tb Is Nothing Then
                        ' Reached only when the name matches nothing in either container.
                        Throw New HttpException(FormatResourceString("Validator_control_not_found", Me.ControlToFill, "ControlToFill", Me.ID))
                    End If
                End If
            End If

            ' Applies only to the TextBox target. The script reads the box's value on the client
            ' at click time and adds selectedfile only when that value is non-empty; a box holding
            ' a.jpg opens UploadDialog.aspx?Id=<client id>&selectedfile=a.jpg.
            If String.Empty.Equals(Me._returnFunction) Then
                Me._onClick = "var host = window.open('UploadDialog.aspx?Id=" & Me._tb.ClientID & "' + ((document.getElementById('" & Me._tb.ClientID & "').value!='') ? '&selectedfile=' + document.getElementById('" & Me._tb.ClientID & "').value : ''), 'browse', 'width=760,height=400,status=yes,resizable=yes'); host.focus();"
                ' When editing is not allowed, typing is blocked, and clicking the box blurs it
                ' and opens the dialog. This is set here, before the box renders, which is
                ' usually ahead of this button.
                If Not Me._allowEditTextBox Then
                    ' Returning false from keydown cancels each keystroke, so the box cannot be
                    ' typed in.
                    Me._tb.Attributes.Add("onkeydown", "return false;")
                    Me._tb.Attributes.Add("onClick", "this.blur();" & Me._onClick)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the settings table the dialog page reads, keyed by the same Id that goes into the
        ''' dialog URL. Values are stored as strings: booleans as True or False, and integers
        ''' through ToString, so the default limits arrive as -1.
        ''' </summary>
        Private Sub RegisterSession()
            Dim table As New Hashtable()
            ' For a TextBox target, ControlToFill holds its client ID and ReturnFunction is empty.
            ' For a callback target, both entries hold the function name.
            If String.Empty.Equals(Me._returnFunction) Then
                table.Add("ControlToFill", Me._tb.ClientID)
                table.Add("ReturnFunction", Me._returnFunction)
            Else
                table.Add("ControlToFill", Me._returnFunction)
                table.Add("ReturnFunction", Me._returnFunction)
            End If
            table.Add("ShowExceptions", Me._showExceptions.ToString())
            table.Add("UploadDirectory", Me._uploadDirectory)
            table.Add("AllowUpload", Me._allowUpload.ToString())
            table.Add("ShowUploadFirst", Me._showUploadFirst.ToString())
            table.Add("MaxWidth", Me.MaxWidth.ToString())
            table.Add("MinWidth", Me._minWidth.ToString())
            table.Add("MaxHeight", Me._maxHeight.ToString())
            table.Add("MinHeight", Me._minHeight.ToString())
            table.Add("MaxBytes", Me._maxBytes.ToString())
            table.Add("AllowEdit", Me._allowEdit.ToString())
            table.Add("AllowDelete", Me._allowDelete.ToString())
            table.Add("AllowCreateDirectory", Me._allowCreateDirectory.ToString())
            table.Add("AllowRename", Me._allowRename.ToString())
            table.Add("FileTypes", Me._fileTypes)
            table.Add("UseRelativePaths", Me._useRelativePaths.ToString())
            table.Add("DemoMode", Me._demoMode.ToString())
            table.Add("FontName", Me._fontName)
            table.Add("FontSize", Me._fontSize)
            table.Add("TempExtension", Me._tempExtension)
            table.Add("CultureKey", Me._cultureKey)
            ' A DataStore value other than Session or Application, such as Cookie, stores nothing
            ' in this step; the cache entry below is still written.
            If Me._dataStore = "Session" Then
                If String.Empty.Equals(Me._returnFunction) Then
                    ' The key is UpldDlg plus the Id, e.g. UpldDlgctl00_txtImage. Application
                    ' state is shared across the whole application, so two pages using the same Id
                    ' there overwrite each other's entry.
                    HttpContext.Current.Session("UpldDlg" & Me._tb.ClientID) = table
                Else
                    HttpContext.Current.Session("UpldDlg" & Me._returnFunction) = table
                End If
            ElseIf Me._dataStore = "Application" Then
                If String.Empty.Equals(Me._returnFunction) Then
                    HttpContext.Current.Application("UpldDlg" & Me._tb.ClientID) = table
                Else
                    HttpContext.Current.Application("UpldDlg" & Me._returnFunction) = table
                End If
            End If

            ' The cache copy is keyed by session ID plus Id, so it stays per user even in
            ' Application mode. It expires one hour after this call with no sliding renewal, and
            ' each call replaces the previous entry and restarts the hour.
            If String.Empty.Equals(Me._returnFunction) Then
                HttpContext.Current.Cache.Insert(HttpContext.Current.Session.SessionID & Me._tb.ClientID, table, Nothing, DateTime.Now.AddHours(1), TimeSpan.Zero)
            Else
                ' The callback target's entry gets high priority, which makes eviction under
                ' memory pressure less likely, and registers CacheRemoved.
                HttpContext.Current.Cache.Insert(HttpContext.Current.Session.SessionID & Me._returnFunction, table, Nothing, DateTime.Now.AddHours(1), TimeSpan.Zero, CacheItemPriority.High, New CacheItemRemovedCallback(AddressOf CacheRemoved))
            End If
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' For a TextBox target, OnPreRender must have run first, because _tb is read here.
            If String.Empty.Equals(Me._returnFunction) Then
                Me._link = "UploadDialog.aspx?Id=" & Me._tb.ClientID
            Else
                Me._link = "UploadDialog.aspx?Id=" & Me._returnFunction
                ' Rebuilt at render time with the 760-pixel window. The preselected file therefore
                ' reflects PreselectedFile as it stands now, including the TextBox text when
                ' ControlToFill is also set and no file was given.
                Me._onClick = "var host = window.open('UploadDialog.aspx?Id=" & Me._returnFunction & "&selectedfile=" & EncodeQueryValue(Me.PreselectedFile) & "', 'browse', 'width=760,height=400,status=yes,resizable=yes'); host.focus();"
            End If

            ' Storing at render time captures any property changes made after the ReturnFunction
            ' setter last stored the settings.
            Me.RegisterSession()

            ' A non-empty Text renders an anchor whose href does nothing, so only the click
            ' handler opens the dialog. CssClass is written only when it is not Nothing.
            If Not String.Empty.Equals(Me.Text) Then
                writer.Write("<a href=""javascript://""" & If(Me._cssClass IsNot Nothing, " class=""" & Me._cssClass & """", "") & " onClick=""" & Me._onClick & """>" & Me.Text & "</a>")
            Else
                writer.Write("<input type=""button"" value=""" & Me._value & """" & If(Me._cssClass IsNot Nothing, " class=""" & Me._cssClass & """", "") & " onClick=""" & Me._onClick & """ />")
            End If
        End Sub

        <Bindable(True), DefaultValue("false"), Category("Data"), _
        Description("Gets/sets the AllowCreateDirectory.")> _
        Public Property AllowCreateDirectory() As Boolean
            Get
                Return Me._allowCreateDirectory
            End Get
            Set(ByVal value As Boolean)
                Me._allowCreateDirectory = value
            End Set
        End Property

        <Bindable(True), DefaultValue("false"), Category("Data"), _
        Description("Gets/sets the AllowDelete.")> _
        Public Property AllowDelete() As Boolean
            Get
                Return Me._allowDelete
            End Get
            Set(ByVal value As Boolean)
                Me._allowDelete = value
            End Set
        End Property

        <Bindable(True), DefaultValue("false"), Category("Data"), _
        Description("Gets/sets the AllowEdit.")> _
        Public Property AllowEdit() As Boolean
            Get
                Return Me._allowEdit
            End Get
            Set(ByVal value As Boolean)
                Me._allowEdit = value
            End Set
        End Property

        ''' <summary>
        ''' Read in OnPreRender, so it matters only for a ControlToFill target and must be set
        ''' before prerender.
        ''' </summary>
        <Description("Gets/sets the AllowEditTextBox.")> _
        Public Property AllowEditTextBox() As Boolean
            Get
                Return Me._allowEditTextBox
            End Get
            Set(ByVal value As Boolean)
                Me._allowEditTextBox = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, while the other Allow flags start as False.
        ''' </summary>
        Private _allowUpload As Boolean = True

        <Description("Gets/sets the AllowRename.")> _
        Public Property AllowRename() As Boolean
            Get
                Return Me._allowRename
            End Get
            Set(ByVal value As Boolean)
                Me._allowRename = value
            End Set
        End Property

        <Bindable(True), DefaultValue("true"), Category("Data"), _
        Description("Gets/sets the AllowUpload.")> _
        Public Property AllowUpload() As Boolean
            Get
                Return Me._allowUpload
            End Get
            Set(ByVal value As Boolean)
                Me._allowUpload = value
            End Set
        End Property

        ''' <summary>
        ''' Server ID of the TextBox to fill. ValidatedControlConverter lets the designer offer the
        ''' page's validatable controls, such as TextBoxes.
        ''' </summary>
        <DefaultValue(""), Category("Behavior"), _
        Description("Gets/sets the ControlToFill."), _
        TypeConverter(GetType(ValidatedControlConverter))> _
        Public Property ControlToFill() As String
            Get
                Return Me._controlToFill
            End Get
            Set(ByVal value As String)
                Me._controlToFill = value
            End Set
        End Property

        <Bindable(True), DefaultValue(""), Category("Appearance"), _
        Description("Gets/sets the CssClass.")> _
        Public Property CssClass() As String
            Get
                Return Me._cssClass
            End Get
            Set(ByVal value As String)
                Me._cssClass = value
            End Set
        End Property

        <Description("Gets/sets the CultureKey.")> _
        Public Property CultureKey() As String
            Get
                Return _cultureKey
            End Get
            Set(ByVal value As String)
                _cultureKey = value
                ' Setting this also adds a language cookie with the same value to the current
                ' response, expiring twelve months later, so a live HttpContext is required.
                Dim bakcie As New HttpCookie("language", value)
                bakcie.Expires = DateTime.Now.AddMonths(12)
                HttpContext.Current.Response.Cookies.Add(bakcie)
            End Set
        End Property

        ''' <summary>
        ''' Read by RegisterSession, which acts only on Session and Application.
        ''' </summary>
        <Description("Gets/sets the DataStore.[Session|Application|Cookie]")> _
        Public Property DataStore() As String
            Get
                Return _dataStore
            End Get
            Set(ByVal value As String)
                _dataStore = value
            End Set
        End Property

        <Bindable(True), DefaultValue("false"), Category("Appearance"), _
        Description("Gets/sets the DemoMode.")> _
        Public Property DemoMode() As Boolean
            Get
                Return Me._demoMode
            End Get
            Set(ByVal value As Boolean)
                Me._demoMode = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults for the remaining options. Each -1 size or byte limit is passed to the dialog
        ''' unchanged.
        ''' </summary>
        Private _dataStore As String = "Session"
        Private _fileTypes As String = "jpg,gif,png"
        Private _fontName As String = "Verdana, Helvetica, Sans"
        Private _fontSize As String = "11px"
        ''' <summary>
        ''' Assigned only in Render, so Link returns an empty string before then.
        ''' </summary>
        Private _link As String = ""
        Private _maxBytes As Integer = -1
        Private _maxHeight As Integer = -1
        Private _maxWidth As Integer = -1
        Private _minHeight As Integer = -1
        Private _minWidth As Integer = -1
        ''' <summary>
        ''' Assigned by OnPreRender, the ReturnFunction setter and Render; the last of these to run
        ''' wins.
        ''' </summary>
        Private _onClick As String = ""
        Private _preselectedFile As String = String.Empty
        Private _returnFunction As String = String.Empty
        Private _tempExtension As String = ".tmp"
        Private _totalHeight As Integer = -1
        Private _totalWidth As Integer = -1
        ''' <summary>
        ''' Relative by default; the UploadDirectory setter shows how ~/ is resolved.
        ''' </summary>
        Private _uploadDirectory As String = "images/"
        ''' <summary>
        ''' Caption of the input button used when Text is empty.
        ''' </summary>
        Private _value As String = " ... "

        <Bindable(True), DefaultValue("jpg,gif,png"), Category("Data"), _
        Description("Sets the FileTypes.")> _
        Public Property FileTypes() As String
            Get
                Return Me._fileTypes
            End Get
            Set(ByVal value As String)
                Me._fileTypes = value
            End Set
        End Property

        <Description("Gets/sets the FontName.")> _
        Public Property FontName() As String
            Get
                Return Me._fontName
            End Get
            Set(ByVal value As String)
                Me._fontName = value
            End Set
        End Property

        <Description("Gets/sets the FontSize.")> _
        Public Property FontSize() As String
            Get
                Return Me._fontSize
            End Get
            Set(ByVal value As String)
                Me._fontSize = value
            End Set
        End Property

        <Description("Gets the JavascriptLink.")> _
        Public ReadOnly Property JavascriptLink() As String
            Get
                ' Reading this stores the settings as a side effect and returns the current click
                ' script. Outside a request it returns an empty string and stores nothing. Before
                ' OnPreRender or a ReturnFunction assignment, the script is still empty.
                If HttpContext.Current IsNot Nothing Then
                    Me.RegisterSession()
                    Return Me._onClick
                End If
                Return String.Empty
            End Get
        End Property

        <Description("Gets/sets the Link.")> _
        Public ReadOnly Property Link() As String
            Get
                If HttpContext.Current IsNot Nothing Then
                    ' Same side effect as JavascriptLink, but the URL is filled in only during
                    ' Render.
                    Me.RegisterSession()
                    Return Me._link
                End If
                Return String.Empty
            End Get
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the MaxBytes.")> _
        Public Property MaxBytes() As Integer
            Get
                Return Me._maxBytes
            End Get
            Set(ByVal value As Integer)
                Me._maxBytes = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the MaxHeight.")> _
        Public Property MaxHeight() As Integer
            Get
                Return Me._maxHeight
            End Get
            Set(ByVal value As Integer)
                Me._maxHeight = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the MaxWidth.")> _
        Public Property MaxWidth() As Integer
            Get
                Return Me._maxWidth
            End Get
            Set(ByVal value As Integer)
                Me._maxWidth = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the MinHeight.")> _
        Public Property MinHeight() As Integer
            Get
                Return Me._minHeight
            End Get
            Set(ByVal value As Integer)
                Me._minHeight = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the MinWidth.")> _
        Public Property MinWidth() As Integer
            Get
                Return Me._minWidth
            End Get
            Set(ByVal value As Integer)
                Me._minWidth = value
            End Set
        End Property

        <Description("Gets/sets the PreselectedFile.")> _
        Public Property PreselectedFile() As String
            Get
                ' When no file was set, the TextBox text is taken instead. Once a non-empty value
                ' is cached, later edits to the box are no longer seen.
                If String.IsNullOrEmpty(Me._preselectedFile) AndAlso (Me._tb IsNot Nothing) Then
                    Me._preselectedFile = Me._tb.Text
                End If
                Return Me._preselectedFile
            End Get
            Set(ByVal value As String)
                Me._preselectedFile = value
            End Set
        End Property

        <Description("Gets/sets the ReturnFunction.")> _
        Public Property ReturnFunction() As String
            Get
                Return Me._returnFunction
            End Get
            Set(ByVal value As String)
                ' Removes every "()", so pick() becomes pick and can be used in the URL and as the
                ' storage key. The settings are stored immediately; options set after this are
                ' stored again only at render.
                Me._returnFunction = value.Replace("()", "")
                Me.RegisterSession()
                ' Opens a 700-pixel-wide window. Render replaces this script with the 760-pixel
                ' version, so the 700 width appears only through JavascriptLink read before
                ' render.
                Me._onClick = "var host = window.open('UploadDialog.aspx?Id=" & Me._returnFunction & "&selectedfile=" & EncodeQueryValue(Me.PreselectedFile) & "', 'browse', 'width=700,height=400,status=yes,resizable=yes'); host.focus();"
            End Set
        End Property

        <Description("Gets/sets the ShowExceptions.")> _
        Public Property ShowExceptions() As Boolean
            Get
                Return Me._showExceptions
            End Get
            Set(ByVal value As Boolean)
                Me._showExceptions = value
            End Set
        End Property

        <Bindable(True), DefaultValue("false"), Category("Appearance"), _
        Description("Gets/sets the ShowUploadFirst.")> _
        Public Property ShowUploadFirst() As Boolean
            Get
                Return Me._showUploadFirst
            End Get
            Set(ByVal value As Boolean)
                Me._showUploadFirst = value
            End Set
        End Property

        <Description("Gets/sets the TempExtension.")> _
        Public Property TempExtension() As String
            Get
                Return Me._tempExtension
            End Get
            Set(ByVal value As String)
                Me._tempExtension = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the TotalHeight.")> _
        Public Property TotalHeight() As Integer
            Get
                Return Me._totalHeight
            End Get
            Set(ByVal value As Integer)
                ' Pins both bounds, so TotalHeight = 300 sets MinHeight and MaxHeight to 300. Only
                ' the min and max reach the dialog, and a later MinHeight or MaxHeight assignment
                ' overrides one bound.
                Me._totalHeight = value
                Me._minHeight = value
                Me._maxHeight = value
            End Set
        End Property

        <Bindable(True), DefaultValue("-1"), Category("Data"), _
        Description("Gets/sets the TotalWidth.")> _
        Public Property TotalWidth() As Integer
            Get
                Return Me._totalWidth
            End Get
            Set(ByVal value As Integer)
                ' Same pinning for width: TotalWidth = 200 makes MinWidth and MaxWidth both 200.
                Me._totalWidth = value
                Me._minWidth = value
                Me._maxWidth = value
            End Set
        End Property

        <Bindable(True), DefaultValue("images/"), Category("Data"), _
        Description("Gets/sets the UploadDirectory.")> _
        Public Property UploadDirectory() As String
            Get
                Return Me._uploadDirectory
            End Get
            Set(ByVal value As String)
                ' Values starting with / or . are kept as given, and so is anything set outside a
                ' request. Otherwise each ~/ becomes the application path: with ApplicationPath
                ' /shop, ~/images/ becomes /shop/images/, and at the root / it becomes /images/. A
                ' plain images/ has no ~/ and is stored unchanged.
                If value.Length > 0 Then
                    If (value.Substring(0, 1) <> "/") AndAlso (value.Substring(0, 1) <> ".") Then
                        If HttpContext.Current IsNot Nothing Then
                            Me._uploadDirectory = value.Replace("~/", HttpContext.Current.Request.ApplicationPath & If(HttpContext.Current.Request.ApplicationPath <> "/", "/", ""))
                        Else
                            Me._uploadDirectory = value
                        End If
                    Else
                        Me._uploadDirectory = value
                    End If
                Else
                    Me._uploadDirectory = value
                End If
            End Set
        End Property

        <Bindable(True), DefaultValue("false"), Category("Data"), _
        Description("Gets/sets the UseRelativePaths.")> _
        Public Property UseRelativePaths() As Boolean
            Get
                Return Me._useRelativePaths
            End Get
            Set(ByVal value As Boolean)
                Me._useRelativePaths = value
            End Set
        End Property

        <Bindable(True), DefaultValue(" ... "), Category("Appearance"), _
        Description("Gets/sets the Value.")> _
        Public Property Value() As String
            Get
                Return Me._value
            End Get
            Set(ByVal value As String)
                Me._value = value
            End Set
        End Property
    End Class

End Namespace
