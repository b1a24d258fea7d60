Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.ComponentModel

Namespace Web.UI.pinToolbar
    ''' <summary>
    ''' Inner markup is parsed into the Items property; each Toolbar holds its own items.
    ''' </summary>
    <ParseChildren(True, "Items"), DefaultProperty("Items"), Designer(GetType(pinToolbarDesign)), ToolboxData("<{0}:pinToolbar runat=server></{0}:pinToolbar>"), ToolboxBitmap(GetType(WebControl), "Ico.pinToolbar.bmp")> _
    Public Class pinToolbar
        Inherits WebControl
        Implements IPostBackDataHandler
        ''' <summary>
        ''' The five events pass the toolbar item itself as sender, not the control, so a handler
        ''' casts sender to the item class to read its state. LoadPostData has already written the
        ''' posted status back into that item when these events fire.
        ''' </summary>
        Event ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Event ItemChanged(ByVal sender As Object, ByVal e As EventArgs)
        Event PopupAction(ByVal sender As Object, ByVal e As EventArgs)
        Event ColorChange(ByVal sender As Object, ByVal e As EventArgs)
        Event TextEntered(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Holds the Toolbar objects built from the inner markup. Lookups, script generation and
        ''' event dispatch all walk it in the same nested order: each toolbar in turn, then that
        ''' toolbar's items.
        ''' </summary>
        Private m_objItems As New ToolbarCollection
        ''' <summary>
        ''' Control-wide flag that OnPreRender and the item branches OR with each item's own
        ''' AutoPostBack. When it is True, every item other than Distance and Separator is wired to
        ''' the tbEvent handler, whatever its own setting.
        ''' </summary>
        Private m_bPostback As Boolean = False
        Private m_sInitiator As String = ""
        Private m_sLanguage As String = "EN"
        ''' <summary>
        ''' The default Style3 matches the DefaultValue attribute on DisplayStyle, so the designer
        ''' does not persist the value when it is left unchanged.
        ''' </summary>
        Private m_enStyle As enStyle = enStyle.Style3
        ''' <summary>
        ''' Through the setter this holds either an empty string or a path ending in "/" or "\".
        ''' IsToolbarFolderAvailable may overwrite it during Render when it is empty.
        ''' </summary>
        Private m_sToolbarPath As String = ""
        ''' <summary>
        ''' When False, IsToolbarFolderAvailable returns True at once. An empty ToolbarDirectory
        ''' then stays empty, and the iframe src becomes just "pinToolbar.html", relative to the
        ''' current page.
        ''' </summary>
        Private m_bCheckToolbarDirectory As Boolean = True
        Private m_iIndex As Integer

        ''' <summary>
        ''' Numbering starts at 1. The value is written into the generated script as its integer,
        ''' one per toolbar, through objToolbarN.design.
        ''' </summary>
        Public Enum enStyle
            Style1 = 1
            Style2 = 2
            Style3 = 3
            Style4 = 4
        End Enum
        ''' <summary>
        ''' Also decides whether OnPreRender registers the hidden status field and the onsubmit
        ''' copy. Both appear only when at least one item, or this flag, enables postback and view
        ''' state is on.
        ''' </summary>
        <Category("Behavior"), Bindable(False), DefaultValue(False), Description("AutoPostback if button is clicked.")> _
        Public Property AutoPostBack() As Boolean
            Get
                Return m_bPostback
            End Get
            Set(ByVal Value As Boolean)
                m_bPostback = Value
            End Set
        End Property
        <Category("Appearance"), Bindable(False), DefaultValue(True), Description("If ToolbarDirectory is set the url is verified by access.")> _
        Public Property CheckToolbarDirectory() As Boolean
            Get
                Return m_bCheckToolbarDirectory
            End Get
            Set(ByVal Value As Boolean)
                m_bCheckToolbarDirectory = Value
            End Set
        End Property
        ''' <summary>
        ''' One style applies to all toolbars of this control. Every objToolbarN receives the same
        ''' design number.
        ''' </summary>
        <Category("Appearance"), Bindable(False), DefaultValue(enStyle.Style3), Description("Defines the look and feel.")> _
       Public Property DisplayStyle() As enStyle
            Get
                Return m_enStyle
            End Get
            Set(ByVal Value As enStyle)
                m_enStyle = Value
            End Set
        End Property
        ''' <summary>
        ''' The property is read-only, so the page parser and the designer add toolbars to the
        ''' existing collection instead of replacing it. ParseChildren names this property, which
        ''' sends the inner markup here.
        ''' </summary>
        <Category("Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True), PersistenceMode(PersistenceMode.InnerDefaultProperty), MergableProperty(False)> _
         Public ReadOnly Property Items() As ToolbarCollection
            Get
                Return m_objItems
            End Get
        End Property
        ''' <summary>
        ''' The Visual Basic Trim returns "" for Nothing, so assigning Nothing stores an empty
        ''' string rather than a null reference.
        ''' </summary>
        <Category("Default"), Bindable(False), DefaultValue(""), Description("Language string needed for color dialog.")> _
          Public Property Language() As String
            Get
                Return m_sLanguage
            End Get
            Set(ByVal Value As String)
                m_sLanguage = Trim(Value)
            End Set
        End Property
        ''' <summary>
        ''' Render uses this value as the prefix of the iframe src, and IsToolbarFolderAvailable
        ''' uses it as the prefix of the probed file. Both append "pinToolbar.html" directly, which
        ''' is why the setter guarantees a trailing separator.
        ''' </summary>
        <Category("Appearance"), Bindable(False), DefaultValue(""), Description("Url that points to 'toolbar' folder when toolbar folder is outside of web application root.")> _
        Public Property ToolbarDirectory() As String
            Get
                Return m_sToolbarPath
            End Get
            Set(ByVal Value As String)
                ' Trims and ensures a trailing slash or backslash so file names can be appended,
                ' e.g. "/app/tb" becomes "/app/tb/". An empty value stays empty, which lets
                ' IsToolbarFolderAvailable look for the folder itself.
                Dim sUrl As String = ""
                ' Trim also maps Nothing to "". A null assignment therefore clears the directory
                ' and gives the automatic folder search another chance.
                sUrl = Trim(Value)
                If sUrl <> "" AndAlso (Not sUrl.EndsWith("/") And Not sUrl.EndsWith("\")) Then
                    sUrl += "/"
                End If
                m_sToolbarPath = sUrl
            End Set
        End Property
        ''' <summary>
        ''' Builds a client condition that calls Page_ClientValidate when the clicked item's tag
        ''' belongs to an item with CausesValidation. For Ids a and b it gives "if(item.tag=='a' ||
        ''' item.tag=='b') { try {Page_ClientValidate();} catch(Error) {};}". Returns "" when no
        ''' item needs validation.
        ''' </summary>
        Private Function GetClientValidationString()
            Dim sValidate As String = ""
            Dim iCount As Integer = 0

            ' The opening "if(" is written before any item is known. When no item has
            ' CausesValidation, iCount stays 0 and the check at the end discards this partial
            ' text.
            Try
                sValidate = "if("
                For Each tb As Toolbar In Me.Items()
                    For Each item As ToolbarObject In tb.Items
                        If item.CausesValidation = True Then
                            If iCount > 0 Then
                                sValidate += " || "
                            End If
                            ' Each Id becomes one single-quoted comparison against item.tag. In
                            ' the generated tbEvent function, item.tag holds the item Id whenever
                            ' postback is on.
                            sValidate += "item.tag=='" & item.Id & "'"
                            iCount += 1
                        End If
                    Next
                Next
                ' The try/catch in the emitted script lets the generated handler go on when the
                ' page defines no Page_ClientValidate function.
                sValidate += ") { try {Page_ClientValidate();} catch(Error) {};}"
            Catch
                sValidate = ""
            End Try

            If iCount = 0 Then
                Return ""
            Else
                Return sValidate + vbCrLf
            End If
        End Function
        ''' <summary>
        ''' Searches all toolbars in order and returns the first item with a matching Id, or Nothing
        ''' when none matches. Later items with a duplicate Id are never found.
        ''' </summary>
        Public Function GetObjectById(ByVal sId As String) As ToolbarObject
            Dim sReturn As ToolbarObject = Nothing

            ' Any exception during enumeration is swallowed and the function returns Nothing.
            ' Callers such as LoadPostData therefore treat a failure the same as an unknown Id.
            Try
                For Each tb As Toolbar In Me.Items
                    For Each item As ToolbarObject In tb.Items
                        ' Visual Basic string comparison treats Nothing as equal to "". A Nothing
                        ' sId therefore matches the first item whose Id is empty.
                        If item.Id = sId Then
                            Return item
                        End If
                    Next
                Next

                sReturn = Nothing

            Catch
            End Try

            Return sReturn
        End Function
        ''' <summary>
        ''' With the check off this returns True and leaves ToolbarDirectory as set. When
        ''' ToolbarDirectory is empty, it looks for pinToolbar.html under bin\toolbar first, then
        ''' toolbar, and sets the property to the first one found. Any exception makes it report
        ''' False.
        ''' </summary>
        Private Function IsToolbarFolderAvailable() As Boolean
            Dim sFile As String = ""
            Dim sUrl As String = ""

            If Not m_bCheckToolbarDirectory Then Return True

            ' If Page or Request is not available, the access throws and the base path becomes
            ' empty. The next statement then turns it into "/".
            Try
                sUrl = Me.Page.Request.ApplicationPath
            Catch
                sUrl = ""
            End Try
            ' ApplicationPath is "/" at the site root and "/app" below it. The slash gives
            ' "/app/toolbar", which the setter then ends with "/".
            If Not sUrl.EndsWith("/") Then sUrl += "/"

            Try
                If (ToolbarDirectory = "") Then
                    ' The probe checks a file on disk, while the value stored below is the
                    ' matching URL path. For ApplicationPath "/app" the stored value is
                    ' "/app/bin/toolbar", and the setter turns it into "/app/bin/toolbar/".
                    sFile = (Me.Page.Request.PhysicalApplicationPath & "bin\toolbar\pinToolbar.html")
                    If System.IO.File.Exists(sFile) Then
                        ' Assigning through the property runs the setter, so the trailing "/" is
                        ' added here. Render then reads the completed value when it builds the
                        ' iframe src.
                        ToolbarDirectory = sUrl & "bin/toolbar"
                        Return True
                    Else
                        sFile = (Me.Page.Request.PhysicalApplicationPath & "toolbar\pinToolbar.html")
                        If System.IO.File.Exists(sFile) Then
                            ToolbarDirectory = sUrl & "toolbar"
                            Return True
                        End If
                    End If
                Else
                    ' A configured directory is tried as a URL first. Only an empty result from
                    ' that request leads to the MapPath read below.
                    sFile = ToolbarDirectory() & "pinToolbar.html"
                    ' An https URL is not fetched: ReadFileFromUrl returns "https", which is
                    ' non-empty, so the folder counts as available. An empty result falls back to
                    ' reading the file from the mapped local path, where a missing file throws and
                    ' yields False.
                    Dim sTemp As Object = Me.ReadFileFromUrl(sFile)
                    If sTemp = "" Then
                        Dim sFileName As String = Me.Page.Server.MapPath(ToolbarDirectory() & "pinToolbar.html")
                        ' The content is read and discarded. Only whether the file opens and reads
                        ' matters, and any failure goes to the empty Catch.
                        Dim fileReader As System.IO.StreamReader = New System.IO.StreamReader(sFileName)
                        fileReader.ReadToEnd()
                        fileReader.Close()
                    End If
                    ' Reached after either a non-empty URL response or a successful local read. A
                    ' response with any content at all counts as the folder being available.
                    Return True
                End If
            Catch
            End Try

            ' Reached when neither default folder holds pinToolbar.html, or when any step above
            ' threw.
            Return False
        End Function
        ''' <summary>
        ''' Runs on every postback because OnInit registers the control, not because a field named
        ''' after UniqueID was posted. The status field holds "id:value" pairs separated by
        ''' semicolons, e.g. "b1:1;c1:#ff0000". It is only parsed when view state is on and either
        ''' this control started the postback or the field is non-empty. Always returns True, so
        ''' RaisePostDataChangedEvent follows on each such postback.
        ''' </summary>
        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements System.Web.UI.IPostBackDataHandler.LoadPostData
            ' The plain Or evaluates both lookups. The first condition is true when this control's
            ' ClientID was passed to __doPostBack; the second is true when the onsubmit or tbEvent
            ' script filled the status field.
            If Me.EnableViewState AndAlso (postCollection("__EVENTTARGET") = Me.ClientID _
               Or postCollection("__" & Me.ClientID & "_status") <> "") Then

                Dim sData As String = postCollection("__" & Me.ClientID & "_status")
                Dim pCh As Char() = New Char() {";"}
                Dim sItems As String() = sData.Split(pCh)
                For iCount = 0 To sItems.Length - 1
                    If sItems(iCount) <> "" Then
                        Dim pch2 As Char() = New Char() {":"}
                        ' Limiting the split to two parts keeps colons inside the value. For
                        ' example, "t1:a:b" gives the Id "t1" and the value "a:b". An entry
                        ' without a colon yields one part and is skipped.
                        Dim sEntry As String() = sItems(iCount).Split(pch2, 2)
                        If sEntry.Length < 2 Then Continue For
                        ' Both halves are trimmed, so an entry such as "b1 : 1" still restores
                        ' item b1 with the value "1".
                        Dim sId As String = Trim(sEntry(0))
                        Dim sValue As String = Trim(sEntry(1))

                        ' Type checks are exact, so only the listed classes themselves are
                        ' restored; subclasses are not matched.
                        Dim item As ToolbarObject = Me.GetObjectById(sId)
                        If item Is Nothing Then Continue For
                        If item.GetType Is GetType(CheckButton) Then
                            ' The client sends "1" for a selected check button; any other value
                            ' clears it.
                            DirectCast(item, CheckButton).Selected = IIf(sValue = "1", True, False)
                        End If
                        If item.GetType Is GetType(ColorButton) Then
                            ' The color is stored exactly as posted. OnPreRender escapes it with
                            ' JsString when it writes the color back into the next page's script.
                            DirectCast(item, ColorButton).Color = sValue
                        End If
                        If item.GetType Is GetType(PopupButton) Then
                            DirectCast(item, PopupButton).Value = sValue
                        End If
                        If item.GetType Is GetType(TextBox) Then
                            ' The text is stored as posted. OnPreRender passes it through JsString
                            ' before emitting the createInput call.
                            DirectCast(item, TextBox).Text = sValue
                        End If
                        If item.GetType Is GetType(DropDownList) Then
                            Dim list As DropDownList
                            list = DirectCast(item, DropDownList)
                            ' Selects exactly the item whose Id equals the posted value and clears
                            ' all others. An unknown value leaves none selected.
                            For Each li As ListItem In list.Items
                                ' This server-side selection then drives the selectedIndex line
                                ' that OnPreRender writes. A postback that picks list item "s2"
                                ' therefore re-renders with s2 highlighted.
                                If li.Id = sValue Then
                                    li.Selected = True
                                Else
                                    li.Selected = False
                                End If
                            Next
                        End If
                        ' Menu items are matched by Id in the same way as drop-down items. The
                        ' Selected flags then feed objMenuButton.selectedIndex on the next render.
                        If item.GetType Is GetType(MenuButton) Then
                            Dim oButton As MenuButton = DirectCast(item, MenuButton)
                            For Each li As ListItem In oButton.Items
                                If li.Id = sValue Then
                                    li.Selected = True
                                Else
                                    li.Selected = False
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            Return True
        End Function
        ''' <summary>
        ''' Registering in OnInit puts the control on the list before the page processes postback
        ''' data. On a later call the first load of post data would already have passed.
        ''' </summary>
        Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
            MyBase.OnInit(e)
            ' Without this registration ASP.NET calls LoadPostData only when a posted field name
            ' equals UniqueID, and the toolbar posts no such field.
            If Not Me.Page Is Nothing Then Me.Page.RegisterRequiresPostBack(Me)
        End Sub
        ''' <summary>
        ''' Only builds and registers script here; the markup is written later by Render. There are
        ''' two script blocks keyed by ClientID, the tbEvent handler and the toolbarCreate function,
        ''' plus an onsubmit statement when state must be posted.
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            MyBase.OnPreRender(e)
            ' One buffer is reused for each generated block and is reset before each new block
            ' starts.
            Dim sOut As String = ""
            ' Counts toolbars across the whole control so that each gets a distinct objToolbarN
            ' variable in the generated script.
            Dim iIndex As Integer = 0
            ' Becomes True as soon as any toolbar has a visible item. Only then is the
            ' toolbarCreate block registered.
            Dim fShow As Boolean = False
            ' Becomes True when any item is postback-enabled. It later decides whether the
            ' onsubmit status copy is registered.
            Dim fEvent As Boolean = False

            If Not Page Is Nothing Then
                ' This first pass only decides whether the tbEvent handler and hidden field are
                ' needed. The second loop further down emits the toolbar contents.
                For Each tbCollection As Toolbar In Items()
                    For Each tbObject As ToolbarObject In tbCollection.Items
                        sOut = ""
                        ' Distance and Separator never trigger postback wiring.
                        If Not tbObject.GetType Is GetType(Distance) And Not tbObject.GetType Is GetType(Separator) Then
                            ' The item's own flag is ORed with the control-wide AutoPostBack, so
                            ' either one is enough to wire the item for postback.
                            If tbObject.AutoPostBack Or AutoPostBack Then
                                fEvent = True
                                ' The returned reference is not used; the call makes the page emit
                                ' the __doPostBack script that the generated tbEvent function
                                ' calls.
                                Page.GetPostBackClientEvent(Me, "")
                                If EnableViewState Then
                                    ' This is the field LoadPostData reads back on the next
                                    ' postback.
                                    Page.RegisterHiddenField("__" & ClientID & "_status", "")
                                End If
                                ' The key includes ClientID, so the block is written once per
                                ' control. The outer loop keeps running for later toolbars after
                                ' Exit For, and this guard stops a second copy.
                                If Not (Page.IsClientScriptBlockRegistered("pinToolbarEvent" & ClientID)) Then
                                    Dim temp() As String

                                    ' The page writes a registered client script block exactly as
                                    ' given, so the block includes its own script tags.
                                    sOut &= "<script>" & vbCrLf
                                    ' For ClientID "tb1" this produces "function
                                    ' tbEvent_tb1(id,keyCode) {". keyCode is used further down to
                                    ' restrict text inputs to the Enter key.
                                    temp = New String(4) {sOut, "function tbEvent_", Me.ClientID(), "(id,keyCode) {", vbCrLf}
                                    sOut = String.Concat(temp)
                                    ' __objToolbars_<ClientID> is assigned inside
                                    ' toolbarCreate<ClientID>. The handler can therefore look up
                                    ' items only after that function has run.
                                    temp = New String(4) {sOut, "var item = __objToolbars_", Me.ClientID(), ".getElementById(id);", vbCrLf}
                                    sOut = String.Concat(temp)
                                    ' Inserted after the item lookup because the condition reads
                                    ' item.tag. Validation therefore runs before the status copy
                                    ' and the postback.
                                    sOut += GetClientValidationString()

                                    If EnableViewState Then
                                        ' Browser types starting with "IE", such as "IE6", take
                                        ' this path.
                                        If UCase(Left(Page.Request.Browser.Type, 2)) = "IE" Then
                                            Dim oParent As Control = Me
                                            ' Requires the control to sit inside an HtmlForm. The
                                            ' loop climbs parents until it finds one and has no
                                            ' other stop.
                                            Do
                                                oParent = oParent.Parent
                                            Loop Until oParent.GetType Is GetType(System.Web.UI.HtmlControls.HtmlForm)
                                            ' On IE the form's onsubmit handlers run first,
                                            ' including the status copy registered at the end of
                                            ' OnPreRender. A false result cancels the postback.
                                            temp = New String(4) {sOut, "if(!document.forms['", oParent.ClientID(), "'].fireEvent('onsubmit')) return;", vbCrLf}
                                            sOut = String.Concat(temp)

                                        Else
                                            Dim oParent As Control = Me
                                            Do
                                                oParent = oParent.Parent
                                            Loop Until oParent.GetType Is GetType(System.Web.UI.HtmlControls.HtmlForm)
                                            ' Other browsers copy the client status into the
                                            ' hidden field directly here instead of going through
                                            ' onsubmit.
                                            temp = New String(8) {sOut, "document.forms['", oParent.ClientID(), "'].__", Me.ClientID(), "_status.value = __objToolbars_", Me.ClientID(), ".__getStatus();", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                    End If
                                    ' Text inputs post back only on Enter (key code 13); every
                                    ' other item posts back on any event. The item's tag becomes
                                    ' __EVENTARGUMENT, which RaisePostDataChangedEvent matches
                                    ' against item Ids.
                                    sOut += " if(item.typeIntern == 'INPUT') {" & vbCrLf
                                    sOut += " if(keyCode == '13')" & vbCrLf
                                    temp = New String(4) {sOut, " __doPostBack('", Me.ClientID(), "',item.tag);", vbCrLf}
                                    sOut = String.Concat(temp)
                                    sOut += " } else {" & vbCrLf
                                    temp = New String(4) {sOut, " __doPostBack('", Me.ClientID(), "',item.tag);", vbCrLf}
                                    sOut = String.Concat(temp)
                                    sOut += " }" & vbCrLf
                                    sOut += "}" & vbCrLf
                                    sOut += "</script>"
                                    Page.RegisterClientScriptBlock("pinToolbarEvent" & ClientID, sOut)
                                End If
                                ' Leaves only the inner loop; one postback-enabled item per
                                ' toolbar is enough to set fEvent.
                                Exit For
                            End If
                        End If
                    Next
                Next

                ' The second block is built independently of the first. It declares the client
                ' variable and defines toolbarCreate<ClientID>, which fills objToolbars with every
                ' toolbar and visible item.
                sOut = ""
                If Not Page Is Nothing Then
                    If Not (Page.IsClientScriptBlockRegistered("pinToolbarInit" & ClientID)) Then
                        sOut += "<script>"
                        Dim temp() As String
                        ' Declared outside the function so that tbEvent_<ClientID> and the
                        ' onsubmit statement can reach the same object after toolbarCreate has
                        ' stored it.
                        temp = New String(4) {sOut, "var __objToolbars_", Me.ClientID(), ";", vbCrLf}
                        sOut = String.Concat(temp)
                        ' For ClientID "tb1" this opens "function toolbarCreatetb1(objToolbars,id)
                        ' {". The body runs until the closing brace added after the loop.
                        temp = New String(4) {sOut, "function toolbarCreate", Me.ClientID(), "(objToolbars,id) {", vbCrLf}
                        sOut = String.Concat(temp)
                        temp = New String(4) {sOut, "__objToolbars_", Me.ClientID(), " = objToolbars;", vbCrLf}
                        sOut = String.Concat(temp)

                        ' BackColor.ToArgb gives eight hex digits for any color.
                        ' Right keeps the RGB part, e.g. "ff336699" gives "#336699".
                        If Not BackColor.Equals(Color.Empty) Then
                            ' For example, a BackColor of RGB 51,102,153 gives ToArgb hex
                            ' "ff336699", and this line emits "objToolbars.backcolor='#336699';".
                            temp = New String(4) {sOut, "objToolbars.backcolor='#", Right(BackColor.ToArgb().ToString("x8"), 6), "';", vbCrLf}
                            sOut = String.Concat(temp)
                        End If

                        For Each tbCollection As Toolbar In Items()
                            ' Toolbars are numbered in collection order as objToolbar0,
                            ' objToolbar1, and so on.
                            temp = New String(4) {sOut, "var objToolbar", iIndex, " = objToolbars.createToolbar();", vbCrLf}
                            sOut = String.Concat(temp)
                            ' A toolbar-level Action is written only when set, so the client
                            ' default applies otherwise.
                            If tbCollection.Action <> "" Then
                                temp = New String(6) {sOut, "objToolbar", iIndex, ".action='", tbCollection.Action, "';", vbCrLf}
                                sOut = String.Concat(temp)
                            End If
                            ' The enum is written as its number, e.g. 3 for Style3.
                            temp = New String(6) {sOut, "objToolbar", iIndex, ".design=", DisplayStyle(), ";", vbCrLf}
                            sOut = String.Concat(temp)

                            ' Height is written without quotes, so its text must be a valid script
                            ' expression. For example, "30" gives "objToolbar0.height=30;".
                            If tbCollection.Height <> "" Then
                                temp = New String(6) {sOut, "objToolbar", iIndex, ".height=", tbCollection.Height(), ";", vbCrLf}
                                sOut = String.Concat(temp)
                            End If
                            ' Border is always written, as "true" or "false", whatever its value.
                            sOut += "objToolbar" & iIndex & ".border=" & IIf(tbCollection.Border, "true", "false") & ";" & vbCrLf

                            For Each tbItem As ToolbarObject In tbCollection.Items
                                ' Hidden items emit nothing. If no item in any toolbar is visible,
                                ' fShow stays False and the init script is never registered.
                                If tbItem.Visible Then
                                    fShow = True
                                    ' Each type check is exact, so an item matches at most one
                                    ' branch. An item of any other class, including a subclass,
                                    ' emits nothing but still sets fShow above.
                                    If tbItem.GetType() Is GetType(Button) Then

                                        Dim oButton As Button = DirectCast(tbItem, Button)
                                        If oButton.AutoPostBack Or AutoPostBack Then
                                            ' In postback mode the client handler is
                                            ' tbEvent_<ClientID> and the tag passed is the item
                                            ' Id, so the posted event argument maps back to this
                                            ' item. Otherwise the item's own Action and Tag go to
                                            ' the client unchanged. The other item kinds below
                                            ' follow the same rule.
                                            temp = New String(12) {sOut, "var objButton = objToolbars.createButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""tbEvent_", Me.ClientID(), """,""", oButton.ToolTip, """,""", oButton.Id, """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        Else
                                            temp = New String(12) {sOut, "var objButton = objToolbars.createButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""", oButton.Action, """,""", oButton.ToolTip, """,""", oButton.Tag, """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        ' The enabled flag is set on the created object after
                                        ' construction, before it is added to the toolbar.
                                        If Not oButton.Enabled Then sOut += "objButton.enabled = false;"
                                        ' These appended statements carry no line break. They
                                        ' share a line with the next statement, which is valid
                                        ' because each ends with a semicolon.
                                        sOut += "objToolbar" & iIndex & ".add(objButton);"
                                    End If
                                    If tbItem.GetType() Is GetType(CheckButton) Then

                                        Dim oButton As CheckButton = DirectCast(tbItem, CheckButton)
                                        If oButton.AutoPostBack Or AutoPostBack Then
                                            temp = New String(11) {sOut, "var objButton = objToolbars.createCheckButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""tbEvent_", Me.ClientID(), """,""", oButton.ToolTip, """,""", oButton.Id, ""","}
                                            sOut = String.Concat(temp)
                                            ' Selected becomes a bare true or false argument, and
                                            ' Group is passed as a quoted string after it. Both
                                            ' branches differ only in the handler and the tag.
                                            sOut += IIf(oButton.Selected, "true", "false") & ",""" & oButton.Group & """);" & vbCrLf
                                        Else
                                            temp = New String(11) {sOut, "var objButton = objToolbars.createCheckButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""", oButton.Action, """,""", oButton.ToolTip, """,""", oButton.Tag, ""","}
                                            sOut = String.Concat(temp)
                                            sOut += IIf(oButton.Selected, "true", "false") & ",""" & oButton.Group & """);" & vbCrLf
                                        End If
                                        If Not oButton.Enabled Then sOut += "objButton.enabled = false;"
                                        sOut += "objToolbar" & iIndex & ".add(objButton);"
                                    End If
                                    If tbItem.GetType() Is GetType(ColorButton) Then

                                        Dim oButton As ColorButton = DirectCast(tbItem, ColorButton)
                                        If oButton.AutoPostBack Or AutoPostBack Then
                                            ' Of all the arguments here, only the color passes
                                            ' through JsString, which escapes quotes, backslashes
                                            ' and markup characters. The second image and tooltip
                                            ' follow the first pair.
                                            temp = New String(16) {sOut, "var objButton = objToolbars.createColorButton(""", oButton.ImageUrl, """,""", oButton.ImageUrl2, """,""tbEvent_", Me.ClientID(), """,""", oButton.ToolTip, """,""", oButton.Tooltip2, """,""", oButton.Id, """,""", JsString(oButton.Color), """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        Else
                                            temp = New String(16) {sOut, "var objButton = objToolbars.createColorButton(""", oButton.ImageUrl, """,""", oButton.ImageUrl2, """,""", oButton.Action, """,""", oButton.ToolTip, """,""", oButton.Tooltip2, """,""", oButton.Tag, """,""", JsString(oButton.Color), """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not oButton.Enabled Then sOut += "objButton.enabled = false;"
                                        sOut += "objToolbar" & iIndex & ".add(objButton);"
                                    End If
                                    If tbItem.GetType() Is GetType(MenuButton) Then
                                        Dim oButton As MenuButton = DirectCast(tbItem, MenuButton)
                                        Dim sActionMenu As String = ""
                                        If oButton.AutoPostBack Or AutoPostBack Then
                                            ' The handler name is chosen once and passed to a
                                            ' single createMenuButton call. Unlike the other
                                            ' buttons, the Id is passed in both modes.
                                            sActionMenu = "tbEvent_" & Me.ClientID()
                                        Else
                                            sActionMenu = oButton.Action
                                        End If

                                        temp = New String(16) {sOut, "var objMenuButton = objToolbars.createMenuButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""", oButton.ImageUrl2, """,""", sActionMenu, """,""", oButton.ToolTip, """,""", oButton.Tooltip2, """,""", oButton.Id, """);", vbCrLf}
                                        sOut = String.Concat(temp)
                                        If Not (oButton.PopupWidth = "") Then
                                            temp = New String(4) {sOut, "objMenuButton.popupwidth =""", oButton.PopupWidth, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        sOut += "objMenuButton.update =" & IIf(oButton.Update, "true", "false") & ";" & vbCrLf
                                        If Not oButton.Enabled Then sOut += "objMenuButton.enabled = false;"
                                        ' iPos counts every list item, including disabled ones, so
                                        ' selectedIndex lines up with the order of the
                                        ' createMenuItem calls below.
                                        Dim iPos As Integer = 0
                                        For Each item As ListItem In oButton.Items
                                            ' If several items are marked selected, the last one
                                            ' wins because each assignment overwrites the previous
                                            ' one.
                                            If item.Selected Then
                                                ' The index is emitted as a quoted string. For
                                                ' example, the third item gives
                                                ' objMenuButton.selectedIndex = "2".
                                                temp = New String(4) {sOut, "objMenuButton.selectedIndex = """, CStr(iPos), """;", vbCrLf}
                                                sOut = String.Concat(temp)
                                            End If
                                            iPos += 1
                                        Next
                                        For Each item As ListItem In oButton.Items
                                            ' Each menu item passes Text, ImageUrl, ToolTip,
                                            ' Value, Tag and Id in that order. The item keeps its
                                            ' own Tag even in postback mode, because the menu
                                            ' button carries the handler.
                                            temp = New String(13) {sOut, "var objMenuItem = objToolbars.createMenuItem(""", item.Text, """, """, item.ImageUrl, """, """, item.ToolTip, """, """, item.Value, """, """, item.Tag, """, """, item.Id, """);"}
                                            sOut = String.Concat(temp)
                                            If Not item.Enabled Then sOut += "objMenuItem.enabled = false;"
                                            sOut += "objMenuButton.add(objMenuItem);"
                                        Next
                                        sOut += "objToolbar" & iIndex & ".add(objMenuButton);"
                                    End If
                                    If tbItem.GetType() Is GetType(PopupButton) Then

                                        Dim oButton As PopupButton = DirectCast(tbItem, PopupButton)
                                        If oButton.AutoPostBack Or AutoPostBack Then
                                            temp = New String(14) {sOut, "var objButton = objToolbars.createPopupButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""tbEvent_", Me.ClientID(), """,""", oButton.ToolTip, """,""", oButton.Id, """,""", oButton.PopupUrl, """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        Else
                                            temp = New String(14) {sOut, "var objButton = objToolbars.createPopupButton(""", oButton.Text, """,""", oButton.ImageUrl, """,""", oButton.Action, """,""", oButton.ToolTip, """,""", oButton.Tag, """,""", oButton.PopupUrl, """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        ' Popup width and height are written only when set, so the
                                        ' client defaults apply otherwise.
                                        If Not (oButton.PopupWidth = "") Then
                                            temp = New String(4) {sOut, "objButton.popupwidth =""", oButton.PopupWidth, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not (oButton.PopupHeight = "") Then
                                            temp = New String(4) {sOut, "objButton.popupheight =""", oButton.PopupHeight, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not oButton.Enabled Then sOut += "objButton.enabled = false;"
                                        sOut += "objToolbar" & iIndex & ".add(objButton);"
                                    End If
                                    If (tbItem.GetType() Is GetType(Label)) Then
                                        Dim oLabel As Label = DirectCast(tbItem, Label)
                                        ' A label has no handler, tag or enabled state; only its
                                        ' text is passed.
                                        temp = New String(6) {sOut, "objToolbar", iIndex, ".add(objToolbars.createLabel(""", oLabel.Text, """));", vbCrLf}
                                        sOut = String.Concat(temp)
                                    End If
                                    If tbItem.GetType() Is GetType(TextBox) Then
                                        Dim action As String = ""
                                        Dim oTextBox As TextBox = DirectCast(tbItem, TextBox)
                                        If oTextBox.AutoPostBack Or AutoPostBack Then
                                            action = "tbEvent_" & Me.ClientID()
                                        Else
                                            action = oTextBox.Action
                                        End If

                                        ' MaxLength 100 is treated as the default and is not
                                        ' written to the client.
                                        If oTextBox.MaxLength <> 100 Or oTextBox.TextMode = TextBox.enTextMode.Password Then
                                            ' The created input is kept in the variable temp so
                                            ' that maxlength and password can be set on it before
                                            ' it is added. For example, MaxLength 20 appends
                                            ' "temp.maxlength=20;".
                                            temp = New String(10) {sOut, "var temp = objToolbars.createInput(""", oTextBox.Width, """,""", JsString(oTextBox.Text), """,""", action, """,""", oTextBox.Id, """);", vbCrLf}
                                            sOut = String.Concat(temp)
                                            If oTextBox.MaxLength <> 100 Then
                                                sOut += "temp.maxlength=" & oTextBox.MaxLength.ToString() & ";"
                                            End If
                                            If oTextBox.TextMode = TextBox.enTextMode.Password Then
                                                sOut += "temp.password =" & IIf(oTextBox.TextMode = TextBox.enTextMode.Password, "true", "false") & ";"
                                            End If
                                            sOut += "objToolbar" & iIndex & ".add(temp);"
                                        Else
                                            ' When neither option differs from the default, the
                                            ' input is created and added in one statement.
                                            temp = New String(12) {sOut, "objToolbar", iIndex, ".add(objToolbars.createInput(""", oTextBox.Width, """,""", JsString(oTextBox.Text), """,""", action, """,""", oTextBox.Id, """));", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                    End If
                                    If tbItem.GetType() Is GetType(DropDownList) Then
                                        Dim list As DropDownList = DirectCast(tbItem, DropDownList)
                                        Dim action As String = ""
                                        If list.AutoPostBack Or AutoPostBack Then
                                            action = "tbEvent_" & Me.ClientID()
                                        Else
                                            action = list.Action
                                        End If
                                        ' The combo receives the handler, tooltip and Id. Its
                                        ' optional sizes, display mode, enabled state, selection
                                        ' and items are set on cmbStyleCombo before it is added to
                                        ' the toolbar.
                                        temp = New String(8) {sOut, "var cmbStyleCombo = objToolbars.createStyleCombo(""", action, """,""", list.ToolTip, """,""", list.Id, """);", vbCrLf}
                                        sOut = String.Concat(temp)
                                        If Not (list.Width = "") Then
                                            temp = New String(4) {sOut, "cmbStyleCombo.width =""", list.Width, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not (list.PopupWidth = "") Then
                                            temp = New String(4) {sOut, "cmbStyleCombo.popupwidth =""", list.PopupWidth, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not (list.PopupHeight = "") Then
                                            temp = New String(4) {sOut, "cmbStyleCombo.popupheight =""", list.PopupHeight, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        ' Value maps to "value" and Tag to "tag1"; Nothing emits
                                        ' no displayValue line.
                                        If list.DisplayValue() <> DropDownList.enDisplayValue.[Nothing] Then
                                            Dim sChange As String = ""
                                            If list.DisplayValue() = DropDownList.enDisplayValue.Value Then
                                                sChange = "value"
                                            End If
                                            If list.DisplayValue() = DropDownList.enDisplayValue.Tag Then
                                                sChange = "tag1"
                                            End If
                                            temp = New String(4) {sOut, "cmbStyleCombo.displayValue =""", sChange, """;", vbCrLf}
                                            sOut = String.Concat(temp)
                                        End If
                                        If Not list.Enabled Then sOut += "cmbStyleCombo.enabled = false;"

                                        ' Positions follow the same order as the
                                        ' createStyleComboItem calls. If several items are
                                        ' selected, the last one wins because each line overwrites
                                        ' the previous one.
                                        Dim iPos As Integer = 0
                                        For Each item As ListItem In list.Items
                                            If item.Selected Then
                                                temp = New String(4) {sOut, "cmbStyleCombo.selectedIndex = """, CStr(iPos), """;", vbCrLf}
                                                sOut = String.Concat(temp)
                                            End If
                                            iPos += 1
                                        Next

                                        For Each item As ListItem In list.Items
                                            ' Every list item is emitted, selected or not, with
                                            ' the same six arguments in the same order as menu
                                            ' items.
                                            temp = New String(13) {sOut, "var objItem = objToolbars.createStyleComboItem(""", item.Text, """,""", item.ImageUrl, """,""", item.ToolTip, """,""", item.Value, """,""", item.Tag, """,""", item.Id, """);"}
                                            sOut = String.Concat(temp)
                                            If Not item.Enabled Then sOut += "objItem.enabled = false;"
                                            sOut += "cmbStyleCombo.add(objItem);"
                                        Next
                                        sOut += "objToolbar" & iIndex & ".add(cmbStyleCombo);"
                                    End If
                                    If tbItem.GetType() Is GetType(Distance) Then
                                        Dim oDistance As Distance = DirectCast(tbItem, Distance)
                                        ' Width is quoted, and UseBackground is appended as a bare
                                        ' boolean second argument.
                                        temp = New String(5) {sOut, "objToolbar", iIndex, ".add(objToolbars.createDistance(""", oDistance.Width, ""","}
                                        sOut = String.Concat(temp)
                                        sOut += IIf(oDistance.UseBackground, "true", "false") & "));" & vbCrLf
                                    End If
                                    If tbItem.GetType() Is GetType(Separator) Then
                                        Dim oSeparator As Separator = DirectCast(tbItem, Separator)
                                        temp = New String(6) {sOut, "objToolbar", iIndex, ".add(objToolbars.createSeparator(""", oSeparator.ImageUrl, """));", vbCrLf}
                                        sOut = String.Concat(temp)
                                    End If
                                End If
                            Next
                            ' Each toolbar joins the collection after all its items, even when
                            ' none of them was visible.
                            sOut += "objToolbars.add(objToolbar" & iIndex & ");"
                            ' Incremented for every toolbar, including toolbars with no visible
                            ' items, so objToolbarN numbers always match the collection order.
                            iIndex += 1
                        Next
                    End If

                    If fShow Then
                        ' create() runs once, after all toolbars have been added, and the function
                        ' body is then closed.
                        sOut += "objToolbars.create();" & vbCrLf
                        sOut += "}" & vbCrLf
                        sOut += "</script>"
                        Page.RegisterClientScriptBlock("pinToolbarInit" & ClientID, sOut)
                    End If

                    If fEvent Then
                        If EnableViewState Then
                            sOut = ""
                            ' Uses the same browser test as the tbEvent block, so both scripts
                            ' address the hidden field in the same style.
                            If UCase(Left(Page.Request.Browser.Type, 2)) = "IE" Then
                                Dim temp() As String
                                ' On IE the hidden field is found by its id; other browsers reach
                                ' it as a named element of the enclosing form.
                                temp = New String(6) {sOut, "document.getElementById('__", Me.ClientID(), "_status').value = __objToolbars_", Me.ClientID(), ".__getStatus();", vbCrLf}
                                sOut = String.Concat(temp)
                            Else
                                Dim oParent As Control = Me
                                Do
                                    oParent = oParent.Parent
                                Loop Until oParent.GetType Is GetType(System.Web.UI.HtmlControls.HtmlForm)
                                Dim temp() As String
                                temp = New String(8) {sOut, "document.forms['", oParent.ClientID(), "'].__", Me.ClientID(), "_status.value = __objToolbars_", Me.ClientID(), ".__getStatus();", vbCrLf}
                                sOut = String.Concat(temp)
                            End If
                            ' Copies the toolbar state into the hidden field on every submit of
                            ' the form, so state survives postbacks started by other controls too.
                            Page.RegisterOnSubmitStatement(Me.ClientID(), sOut)
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' __EVENTARGUMENT carries the Id sent by __doPostBack. Every item whose Id matches raises
        ''' its event, in toolbar order, with the item itself as sender. Button and CheckButton
        ''' share ButtonClick; MenuButton and DropDownList share ItemChanged.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements System.Web.UI.IPostBackDataHandler.RaisePostDataChangedEvent
            ' LoadPostData returns True on every postback, so this method also runs when another
            ' control started the postback. The target check ends it there.
            If Page.Request("__EVENTTARGET") <> Me.ClientID Then Exit Sub
            Dim sTarget As String = Page.Request("__EVENTARGUMENT")

            For Each tb As Toolbar In Me.Items
                For Each object1 As ToolbarObject In tb.Items
                    ' Checks are exact per class. An item whose Id matches but is a Label,
                    ' Distance or Separator raises no event.
                    If object1.GetType() Is GetType(Button) Then
                        If DirectCast(object1, Button).Id = sTarget Then
                            RaiseEvent ButtonClick(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(CheckButton) Then
                        If DirectCast(object1, CheckButton).Id = sTarget Then
                            RaiseEvent ButtonClick(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(MenuButton) Then
                        If DirectCast(object1, MenuButton).Id = sTarget Then
                            RaiseEvent ItemChanged(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(ColorButton) Then
                        If DirectCast(object1, ColorButton).Id = sTarget Then
                            RaiseEvent ColorChange(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(PopupButton) Then
                        If DirectCast(object1, PopupButton).Id = sTarget Then
                            RaiseEvent PopupAction(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(DropDownList) Then
                        If DirectCast(object1, DropDownList).Id = sTarget Then
                            RaiseEvent ItemChanged(object1, EventArgs.Empty)
                        End If
                    End If
                    If object1.GetType() Is GetType(TextBox) Then
                        If DirectCast(object1, TextBox).Id = sTarget Then
                            RaiseEvent TextEntered(object1, EventArgs.Empty)
                        End If
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Returns the body of a GET with a 10-second timeout. For https URLs it returns the
        ''' literal "https" without any request, and "" on any failure.
        ''' </summary>
        Private Function ReadFileFromUrl(ByVal sUrl As String) As String
            Dim sReturn As String = ""
            Try
                If Not sUrl.ToLower.StartsWith("https") Then
                    Dim objRequest As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(sUrl), System.Net.HttpWebRequest)
                    objRequest.Method = "GET"
                    objRequest.Timeout = 10000
                    ' GetResponse throws for HTTP error statuses such as 404. The Catch turns that
                    ' into "", which sends IsToolbarFolderAvailable to the MapPath read.
                    Dim objResponse As System.Net.HttpWebResponse = DirectCast(objRequest.GetResponse, System.Net.HttpWebResponse)
                    Dim objStreamReader As System.IO.StreamReader = New System.IO.StreamReader(objResponse.GetResponseStream())
                    sReturn = objStreamReader.ReadToEnd
                    objStreamReader.Close()
                    objResponse.Close()
                    objRequest.Abort()
                    Return sReturn
                Else
                    sReturn = "https"
                End If
            Catch
                sReturn = ""
            End Try
            Return sReturn
        End Function
        Private Shared Function JsString(ByVal sValue As String) As String
            If sValue Is Nothing Then Return ""
            Dim sb As New System.Text.StringBuilder(sValue.Length)
            For Each ch As Char In sValue
                Select Case ch
                    Case "\"c
                        sb.Append("\\")
                    Case """"c
                        sb.Append("\""")
                    Case "'"c
                        sb.Append("\'")
                    Case Else
                        Dim iCode As Integer = AscW(ch)
                        If iCode < 32 OrElse ch = "<"c OrElse ch = ">"c OrElse ch = "&"c OrElse iCode = &H2028 OrElse iCode = &H2029 Then
                            sb.Append("\u" & iCode.ToString("x4"))
                        Else
                            sb.Append(ch)
                        End If
                End Select
            Next
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Either writes a message span or an iframe. The generated scripts registered in
        ''' OnPreRender are emitted by the page, not here.
        ''' </summary>
        Protected Overrides Sub Render(ByVal ausgabe As System.Web.UI.HtmlTextWriter)
            ' The WebControl attributes, such as id, style and class, are queued on the writer and
            ' land on the iframe opened by RenderBeginTag.
            Me.AddAttributesToRender(ausgabe)
            Dim sHtml As String

            ' Must run before the iframe src is built, since it can fill in ToolbarDirectory.
            If Not IsToolbarFolderAvailable() Then
                sHtml = "<span style='border: 1px solid #c0c0c0; padding: 5px;'>"
                sHtml += "<span style='z-index:10000;font-family: arial;font-size: 12px;color: red'>pinToolbar Warning:&nbsp;&nbsp;</span>"
                ' The current ToolbarDirectory is shown between escaped angle brackets, so an
                ' empty value shows as "<>".
                sHtml += "<span style='font-family: arial;font-size: 12px;'>'toolbar' directory not available in application root or 'ToolbarDirectory' property at " & "&lt;" & ToolbarDirectory & "&gt;" & "</span>"
                sHtml += "</span>"
                ausgabe.Write(sHtml)
                Exit Sub
            End If

            ' At least one toolbar is required; otherwise a message is rendered instead of the
            ' iframe.
            If Me.Items.Count = 0 Then
                sHtml = "<span style='border: 1px solid #c0c0c0; padding: 5px;'>"
                sHtml += "<span style='z-index:10000;font-family: arial;font-size: 12px;color: red'>pinToolbar error:&nbsp;&nbsp;</span>"
                sHtml += "<span style='font-family: arial;font-size: 12px;'>No toolbar item specified. pinToolbar needs at least one toolbar.</span>"
                sHtml += "</span>"
                ausgabe.Write(sHtml)
                Exit Sub
            End If

            ' For example, a ToolbarDirectory of "/app/toolbar/" gives the src
            ' "/app/toolbar/pinToolbar.html".
            sHtml = ToolbarDirectory & "pinToolbar.html"
            ' The frame is named with ClientID, the same suffix used by the generated script
            ' functions.
            ausgabe.AddAttribute("name", Me.ClientID)
            ausgabe.AddAttribute("src", sHtml)
            ausgabe.AddAttribute("frameborder", "0")
            ausgabe.AddAttribute("unselectable", "on")
            ausgabe.AddStyleAttribute("overflow", "hidden")
            ' Unit.ToString gives values such as "300px". An unset Width or Height gives an empty
            ' attribute.
            ausgabe.AddAttribute("width", Me.Width.ToString)
            ausgabe.AddAttribute("height", Me.Height.ToString)
            ' The iframe has no inner content; RenderEndTag closes it right away.
            ausgabe.RenderBeginTag("iframe")
            ausgabe.RenderEndTag()
        End Sub
    End Class
End Namespace
