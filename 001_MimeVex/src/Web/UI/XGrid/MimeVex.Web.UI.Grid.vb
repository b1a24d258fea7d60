' Wraps a GridBase object as an ASP.NET control that keeps all grid settings, columns and data
' sources as attributes on it and renders them as XML passed through an identity XSLT. On an
' ordinary page request, Render fills in size and style, writes the script include, the load hook
' and the stylesheet link once per page, and fills in missing handler URLs. It then raises GetData
' for the first page and writes the transformed grid XML. When the client calls back with GridId
' equal to this control's UniqueID, OnInit records the request kind and AddParsedSubObject loads
' the posted grid state into the primary rows. OnLoad then raises GetData or SaveData and writes
' the grid XML as the entire response, suppressing the rest of the page. Every property reads or
' writes the same attribute store, so values set before Render change what is serialized.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports MimeVex.Web.UI.XGrid.Components.Grid
Imports MimeVex.Web.UI.XGrid.Extensions
Imports MimeVex.Web.UI.XGrid.Xsl
Imports System.Drawing.Design
Imports System.Drawing

Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.Security.Policy
Imports System.Web
Imports System.Text.RegularExpressions

Imports System.ComponentModel.Design
Imports System.Web.UI.Design

Namespace Web.UI.XGrid
    ''' <summary>
    ''' ParseChildren(False) means the markup between the grid's tags is not mapped to properties;
    ''' it reaches AddParsedSubObject as literal text and is turned into columns and data there.
    ''' </summary>
    <ToolboxBitmap(GetType(WebControls.WebControl), "Ico.XGrid.bmp") _
     , DefaultProperty("Id") _
     , Designer(GetType(Designer.SerializerControlDesigner)) _
     , ToolboxData("<{0}:grid style=""POSITION: absolute;"" runat=server></{0}:grid>") _
     , ParseChildren(False) _
     , Description("The MimeVex.Web.UI.XGrid Grid: An Ajax DataGrid") _
     > _
    Public Class Grid
        Inherits WebControl

#Region " Declarations "

        ''' <summary>
        ''' Stored in the "mode" attribute as the lower-cased member name, for example LiveScrolling
        ''' becomes "livescrolling"; the Mode getter parses it back ignoring case.
        ''' </summary>
        Enum ModeType
            Standard
            LocalStandard
            LiveScrolling
            LocalLiveScrolling
            NonPaging
            LocalNonPaging
        End Enum

        ''' <summary>
        ''' Raised in two places: by Render for the first page of the "_default" source, and by
        ''' OnGet for a client GET callback. The handler hands back its data in e.DataSource, which
        ''' the caller then binds.
        ''' </summary>
        Public Event GetData As GetEventHandler
        Public Delegate Sub GetEventHandler(ByVal sender As Object, ByVal e As GetEventArgs)

        ''' <summary>
        ''' Raised only from OnSave, which OnLoad calls when a SAVE callback names this grid.
        ''' </summary>
        Public Event SaveData As SaveEventHandler
        Public Delegate Sub SaveEventHandler(ByVal sender As Object, ByVal e As GridSaveEventArgs)

        ''' <summary>
        ''' Holds every setting, column and data source of the control; the properties below are
        ''' thin wrappers over its attribute store, and SerializeToXml reads from it.
        ''' </summary>
        Friend ajaxGrid As New Components.Grid.GridBase
        ''' <summary>
        ''' Stays None unless OnInit finds a callback addressed to this grid.
        ''' </summary>
        Private _requestType As GridRequestType = GridRequestType.None

        ''' <summary>
        ''' Defaults are written straight into the attribute store, so they are serialized like any
        ''' value the page sets later.
        ''' </summary>
        Sub New()
            Me.Mode = ModeType.Standard

            If JavaScriptFileUrl = Nothing Then

            End If

            ' Only applied when no stylesheet attribute exists yet; an empty string counts as set
            ' here, although InitializeJavascript then writes no link for it.
            If StylesheetUrl Is Nothing Then
                StylesheetUrl = "styles/mimevex/mimevex.grid.css"
            End If

            ' By default, auto initialize the grid when the page loads.
            ' (We have to do this because in CSS versions, it's the page author's responsibility
            ' to run our JScript init function on the page.
            Me.AutoInitializeClientGrid = True

            ' Written explicitly even though the getter also registers True as its default.
            Me.AutoKeyEnabled = True
        End Sub

        ''' <summary>
        ''' The request kind is read at Init, once the control has its ID and parent.
        ''' </summary>
        Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
            ' The base Init runs first, so UniqueID is available for the comparisons below.
            MyBase.OnInit(e)

            ' HttpContext.Current is Nothing outside a live request, for example when the control
            ' is built in a designer; the request kind then stays None.
            If Not HttpContext.Current Is Nothing Then
                Dim sRequestType As String = HttpContext.Current.Request("RequestType")
                Dim sGridId As String = HttpContext.Current.Request("GridId")

                ' The match is exact and case-sensitive on both values. For example,
                ' RequestType=SAVE with GridId equal to this UniqueID gives Save, while "save" or
                ' another grid's id leaves None, so each grid on a page answers only its own
                ' callbacks.
                If (Not sRequestType Is Nothing AndAlso (sRequestType = "SAVE")) AndAlso (sGridId = Me.UniqueID) Then
                    Me.RequestType = GridRequestType.Save
                ElseIf (Not sRequestType Is Nothing AndAlso (sRequestType = "GET")) AndAlso (sGridId = Me.UniqueID) Then
                    Me.RequestType = GridRequestType.Get
                End If
            End If
        End Sub

#End Region

#Region " Methods "
        ''' <summary>
        ''' ASP.NET hands each parsed child here. With ParseChildren(False) and no server tags
        ''' inside, the inner markup arrives as literal text; the cast relies on that and throws
        ''' InvalidCastException for any other child type.
        ''' </summary>
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            ' The object is parsed to see if it has any declarative
            ' datagrid data or not.
            Dim subLiteran As LiteralControl = CType(obj, LiteralControl)

            ' The only valid nodes are column & data node
            Dim xslSheet As String = "xsl.StripWhiteSpaceNodes.xslt"

            ' The fragment is wrapped in a root element that declares the ntb prefix so
            ' ntb-qualified column and data elements parse as XML. The named stylesheet strips
            ' whitespace-only nodes and returns the result as a string.
            Dim xmlChildNodeString As String = XslLib.TransformXml(xslSheet, "<root xmlns:ntb='" & XmlNamespace.Uri & "'>" & subLiteran.Text & "</root>")

            Dim xmlChildNode As New XmlDocument
            ' LoadXml throws XmlException if the declarative markup is not well-formed XML.
            xmlChildNode.LoadXml(xmlChildNodeString)

            ' Only the wrapper's inner XML is passed on, so GridBase sees the declared children
            ' without the temporary root.
            ajaxGrid.DeserializeChildren(xmlChildNode.FirstChild.InnerXml)

            ' Posted state is read only when the callback targets this grid. Because this runs
            ' after the declarative children are loaded, the posted rows replace what the markup
            ' supplied.
            If Not System.Web.HttpContext.Current Is Nothing AndAlso Not System.Web.HttpContext.Current.Request Is Nothing Then
                Dim sGridId As String = System.Web.HttpContext.Current.Request("GridId")
                If (sGridId = Me.UniqueID) Then
                    Me.ParseHttpRequest()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the raw string stored under the name in the GridBase attribute store.
        ''' </summary>
        Public Function GetAttribute(ByVal Name As String) As String
            Return Me.ajaxGrid.GetAttribute(Name)
        End Function

        ''' <summary>
        ''' Lets the base WebControl render its own tag, so ASP.NET composes the style attribute
        ''' from the size, colour and border properties. The regex then extracts the style value.
        ''' For example, rendering style="width:300px;height:200px;" returns
        ''' "width:300px;height:200px;". With no style attribute the match fails and the empty Group
        ''' value is returned.
        ''' </summary>
        Protected Function GetStyle() As String
            Dim output As New StringWriter
            Dim writer As New HtmlTextWriter(output)

            MyBase.Render(writer)

            Dim regTest As New Regex("style=\""(.*)\""", RegexOptions.IgnoreCase)
            Dim renderedOutput As String = output.ToString()
            Dim mc As Match = regTest.Match(renderedOutput)
            Return mc.Groups(1).Value
        End Function

        ''' <summary>
        ''' The registration key is shared by every Grid on the page. The first grid to render
        ''' writes the script, load hook and stylesheet, and later grids see the key registered and
        ''' write nothing.
        ''' </summary>
        Protected Sub InitializeJavascript(ByVal output As HtmlTextWriter)
            Dim isClientScriptRegistered As Boolean = False

            ' Major version 1 runtimes only offer the Page-level registration methods; version 2
            ' and later use Page.ClientScript.
            If Environment.Version.Major < 2 Then
                isClientScriptRegistered = Me.Page.IsClientScriptBlockRegistered("MimeVex.Web.UI.XGrid.GridScript")
            Else
                isClientScriptRegistered = Me.Page.ClientScript.IsClientScriptIncludeRegistered("MimeVex.Web.UI.XGrid.GridScript")
            End If

            ' Only render the scripts once.
            If Not Me.Page Is Nothing AndAlso Not isClientScriptRegistered Then
                'Get the javascript file location.  If the user specifified their own file location (by setting Grid.JavaScriptFileUrl),
                ' then we'll use their file location
                Dim jsFile As String

                ' An empty or blank JavaScriptFileUrl falls back to "mimevex.grid.js", resolved
                ' relative to the page's own URL.
                If JavaScriptFileUrl Is Nothing OrElse JavaScriptFileUrl.Trim = "" Then
                    jsFile = "mimevex.grid.js"
                Else
                    jsFile = JavaScriptFileUrl
                End If

                If Environment.Version.Major < 2 Then
                    ' Registered with a Nothing script body, so the block is only a marker for the
                    ' check above; the tag is written directly to the output.
                    Me.Page.RegisterClientScriptBlock("MimeVex.Web.UI.XGrid.GridScript", Nothing)
                    output.WriteLine("<script type='text/javascript' src='" & jsFile & "' ></script>")
                Else
                    output.WriteLine("<script type='text/javascript' src='" & jsFile & "' ></script>")
                    ' The include is both written inline and registered, so the
                    ' IsClientScriptIncludeRegistered check finds it for the next grid.
                    Me.Page.ClientScript.RegisterClientScriptInclude("MimeVex.Web.UI.XGrid.GridScript", jsFile)
                End If

                If AutoInitializeClientGrid Then
                    ' attachEvent serves browsers without addEventListener. If the script file did
                    ' not load, initZALVALINGrids is undefined and the reference throws, which the
                    ' catch reports with an alert.
                    output.WriteLine("<script>try { if(window.attachEvent){window.attachEvent( ""onload"", initZALVALINGrids );}else{window.addEventListener(""load"",initZALVALINGrids,false);} } catch(e) { alert(""ZALVALIN:Grid Javascript file not found or another unknown error occured. The error was: ""+e.message); } </script>")
                End If

                ' Handle the styles
                If StylesheetUrl IsNot Nothing AndAlso StylesheetUrl.Trim <> "" Then
                    ' Emitted alongside the script, so only the first grid's stylesheet is linked;
                    ' a Nothing, empty or whitespace-only URL writes no link.
                    output.WriteLine("<LINK href=""" & StylesheetUrl & """ type=""text/css"" rel=""stylesheet"" />")
                End If
            End If
        End Sub

        ''' <summary>
        ''' GetDataEvent is the compiler-generated backing field of the GetData event and is Nothing
        ''' when no handler is attached. In that case nothing is bound, but the current grid XML is
        ''' still sent.
        ''' </summary>
        Private Sub OnGet(ByVal e As GetEventArgs)
            ' Raise the OnGet event
            If Not GetDataEvent Is Nothing Then
                RaiseEvent GetData(Me, e)

                ' The source is looked up by the TableId the client sent. An id not yet known gets
                ' a new data source, so a handler can serve secondary tables without declaring
                ' them.
                Dim ds As Components.Model.DataSource = DataSources(e.DataSourceId)

                If ds Is Nothing Then
                    ds = DataSources.AddNewDataSource(e.DataSourceId)
                End If

                ' The handler's data object replaces the source, and DataBind loads its rows
                ' before serialization.
                ds.Source = e.DataSource
                ds.DataBind()
            End If

            ' Write the XML to memory & serve it to the client.
            HttpContext.Current.Response.ContentType = "text/xml"
            ' The response becomes the grid's XML alone. Flush sends it now, and SuppressContent
            ' stops the page's own markup from being appended, although the page lifecycle keeps
            ' running.
            HttpContext.Current.Response.Charset = "utf-8"
            HttpContext.Current.Response.Output.Write(Me.SerializeToXml)

            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
        End Sub

        ''' <summary>
        ''' OnInit has already set RequestType, but OnLoad tests the raw request values again to
        ''' decide which callback to serve.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

            Dim sRequestType As String = HttpContext.Current.Request("RequestType")
            Dim startRow As String = HttpContext.Current.Request("StartRecordIndex")
            Dim pageSize As String = HttpContext.Current.Request("PageSize")
            Dim gridId As String = HttpContext.Current.Request("GridId")

            ' Determine what action is taking place
            ' and whether it is directed at this form or not.
            If Not sRequestType Is Nothing AndAlso "SAVE" = sRequestType AndAlso CStr(Me.UniqueID) = gridId Then
                ' Initialize the values to be block get information.
                Dim iStartRow As Integer = Convert.ToInt32(startRow)
                ' Convert.ToInt32 returns 0 for a missing (Nothing) value and throws
                ' FormatException for non-numeric text.
                Dim iEndRow As Integer = Convert.ToInt32(pageSize)

                ' The save handler receives a fresh argument object. The posted rows are already
                ' in the primary data source, because ParseHttpRequest ran during parsing.
                OnSave(New GridSaveEventArgs)

            ElseIf Not sRequestType Is Nothing AndAlso "GET" = sRequestType AndAlso CStr(Me.UniqueID) = gridId Then
                ' Initialize the values to be block get information.
                Dim iStartRow As Integer = Convert.ToInt32(startRow)
                ' The second value is the page size, not an end index. For example,
                ' StartRecordIndex=40 and PageSize=20 give GetEventArgs(40, 20, ...), meaning 20
                ' rows starting at 40.
                Dim iEndRow As Integer = Convert.ToInt32(pageSize)

                Dim sortColumnName As String = HttpContext.Current.Request("SortColumn")
                Dim sortColumnDirection As String = HttpContext.Current.Request("SortDirection")
                ' TableId chooses which data source OnGet fills; an absent value passes Nothing as
                ' the id.
                Dim datasourceId As String = HttpContext.Current.Request("TableId")

                Dim sort As SortRequest = Nothing
                ' A sort request is built only when both the column and the direction are
                ' non-empty; otherwise Nothing is passed and the handler sees no sort.
                If Not sortColumnName Is Nothing AndAlso _
                   Not sortColumnDirection Is Nothing AndAlso _
                   sortColumnName <> "" AndAlso sortColumnDirection <> "" Then
                    sort = New SortRequest

                    ' The direction must match a SortOrder member name, ignoring case, or
                    ' Enum.Parse throws ArgumentException.
                    sort.SortOrder = CType([Enum].Parse(GetType(Components.Grid.SortOrder), sortColumnDirection, True), Components.Grid.SortOrder)
                    sort.SortField = sortColumnName
                End If


                OnGet(New GetEventArgs(iStartRow, iEndRow, datasourceId, sort))
            End If

            ' The base OnLoad runs after the callback has been answered, so the page's Load
            ' handlers still run for GET and SAVE callbacks.
            MyBase.OnLoad(e)
        End Sub

        Private Sub OnSave(ByVal e As GridSaveEventArgs)
            ' Raising the event with no handlers attached does nothing; the XML written below then
            ' still carries the rows posted by the client.
            RaiseEvent SaveData(Me, e)

            ' Write the XML to memory & serve it to the client.
            HttpContext.Current.Response.ContentType = "text/xml"
            ' Same response handling as OnGet: only the grid XML is delivered and later page
            ' output is suppressed.
            HttpContext.Current.Response.Charset = "utf-8"
            HttpContext.Current.Response.Output.Write(Me.SerializeToXml)

            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
        End Sub

        ''' <summary>
        ''' ParseRequest is called when a new call to the server side control is made.
        ''' </summary>
        Sub ParseHttpRequest()
            Dim updatedGrid As New XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities named in the posted
            ' document.
            updatedGrid.XmlResolver = Nothing

            ' A zero-length body means there is no posted grid state. The GridId check repeats the
            ' caller's guard in case this method is called directly.
            If Not System.Web.HttpContext.Current Is Nothing AndAlso System.Web.HttpContext.Current.Request.InputStream.Length <> 0 _
            AndAlso Not System.Web.HttpContext.Current.Request("GridId") Is Nothing Then

                Try
                    ' The Request indexer may already have read the body while building the form
                    ' collection, so the stream is rewound before parsing.
                    System.Web.HttpContext.Current.Request.InputStream.Position = 0
                    updatedGrid.Load(System.Web.HttpContext.Current.Request.InputStream)
                    ' Kept as text in xmlGridState, which stays available to derived classes after
                    ' parsing.
                    Me.xmlGridState = updatedGrid.OuterXml ' Save the changes in case they result in an error

                Catch
                    ' Any parse failure clears the saved state, so the block below does not
                    ' deserialize rows from a broken body.
                    Me.xmlGridState = Nothing
                End Try
            End If

            If Not Me.xmlGridState Is Nothing Then
                Dim nsManager As XmlNamespaceManager = New XmlNamespaceManager(updatedGrid.NameTable)
                nsManager.AddNamespace(XmlNamespace.Prefix, XmlNamespace.Uri)

                ' Selects the data element of the datasource with id "_default" anywhere in the
                ' posted document and loads its outer XML into the primary rows. The prefix is
                ' bound through the namespace manager because XPath does not see the document's
                ' own prefix declarations.
                Me.ajaxGrid.DataSources.PrimaryData.Rows.DeserializeFromXml(updatedGrid.SelectSingleNode("//ntb:datasource[@id='_default']/ntb:data", nsManager).OuterXml)
            End If
        End Sub

        ''' <summary>
        ''' In design mode nothing is written, and the designer named in the class attributes takes
        ''' over.
        ''' </summary>
        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)

            If Not InDesignMode Then
                ' Set the height, width, & style-information.
                ajaxGrid.Width = Width.Value.ToString
                ' Only the numeric part of each Unit is kept; for example, a width of 300px is
                ' stored as "300".
                ajaxGrid.Height = Height.Value.ToString
                ' The full style string from GetStyle is copied onto the grid, so WebControl
                ' styling such as colours and borders reaches the rendered grid.
                ajaxGrid.SetAttribute("style", Me.GetStyle)

                ' Write the javascript file.
                Me.InitializeJavascript(output)

                ' Inline the XML namespace declaration.
                output.Write(output.NewLine)
                ' Writes <?XML:NAMESPACE prefix="ntb" /> ahead of the grid markup, which uses that
                ' prefix.
                output.WriteBeginTag("?XML:NAMESPACE")
                output.WriteAttribute("prefix", "ntb")
                output.Write(" />")
                output.Write(output.NewLine)

                ' Use the control's unique ID as the grid ID.
                If MyBase.UniqueID IsNot Nothing Then
                    ' The grid's id is the control's UniqueID, which is the value the client sends
                    ' back as GridId and OnInit and OnLoad compare against.
                    ajaxGrid.Id = MyBase.UniqueID
                End If

                ' Specify automatic data handler URLs if required...
                If GetHandlerUrl = Nothing OrElse GetHandlerUrl = "" Then
                    ' With no GetHandlerUrl set and auto mode on, the current page's file name is
                    ' used; for example, /app/orders.aspx gives "orders.aspx". The client
                    ' therefore calls back to the same page, where OnInit and OnLoad handle GET
                    ' and SAVE.
                    If Me.Page IsNot Nothing AndAlso Me.AutoSpecifyDataHandlerUrls Then
                        GetHandlerUrl = Path.GetFileName(Me.Page.Request.FilePath)
                    End If
                End If

                If Me.SaveHandlerUrl = Nothing OrElse Me.SaveHandlerUrl = "" Then
                    If Me.Page IsNot Nothing AndAlso Me.AutoSpecifyDataHandlerUrls Then
                        ' Same fallback for saving. Because the URL is stored as an attribute, it
                        ' persists for any later render of this instance.
                        Me.SaveHandlerUrl = Path.GetFileName(Me.Page.Request.FilePath)
                    End If
                End If

                ' Raise the OnGet event to load any data.
                If Not GetDataEvent Is Nothing Then
                    ' The first page is requested as start 0 with RowsPerPage rows (20 unless set)
                    ' for the "_default" source, and the result is bound straight to PrimaryData.
                    Dim ge As New GetEventArgs(0, Me.RowsPerPage, "_default", Nothing)
                    RaiseEvent GetData(Me, ge)

                    Dim ds As Components.Model.DataSource = DataSources.PrimaryData
                    ds.Source = ge.DataSource
                    ds.DataBind()
                End If

                ' Stream out the HTML to the end-user's web browser
                Dim sHtml As String = Me.SerializeToXml

                Dim xslt As New XslTransform
                ' The identity stylesheet is read from embedded resource text through
                ' GetResourceContents.
                Dim textReader As New XmlTextReader(New StringReader(Components.Model.Rows.GetResourceContents("xsl.HtmlIdentity.xslt")))

                ' An empty Evidence is passed as the stylesheet's evidence, and the resolver
                ' argument is Nothing.
                xslt.Load(textReader, Nothing, New Evidence)

                Using stream As New MemoryStream

                    Dim sw As TextWriter = New StreamWriter(stream)
                    Dim writer As New XmlTextWriter(sw)
                    ' Indented output; SerializeToHtml performs the same transform without this
                    ' setting.
                    writer.Formatting = Formatting.Indented

                    Dim doc As New XPathDocument(New StringReader(sHtml))
                    xslt.Transform(doc, Nothing, writer, Nothing)

                    ' The stream is rewound so the transformed text can be read back from the
                    ' start.
                    stream.Position = 0
                    Dim reader As TextReader = New StreamReader(stream)

                    sHtml = reader.ReadToEnd
                    reader.Close()

                End Using

                ' Written after the script, stylesheet and namespace header, so the grid markup
                ' follows them on the page.
                output.Write(sHtml)

            End If
        End Sub

        ''' <summary>
        ''' Runs the same XML-to-markup transform as Render and returns the string. It does not fill
        ''' in size, style, handler URLs or data, and it writes no scripts or namespace header.
        ''' </summary>
        Friend Function SerializeToHtml() As String
            ' Stream out the HTML to the end-user's web browser
            Dim sHtml As String = Me.SerializeToXml

            Dim xslt As New XslTransform
            Dim textReader As New XmlTextReader(New StringReader(Components.Model.Rows.GetResourceContents("xsl.HtmlIdentity.xslt")))

            xslt.Load(textReader, Nothing, New Evidence)

            Using stream As New MemoryStream

                Dim sw As TextWriter = New StreamWriter(stream)
                Dim writer As New XmlTextWriter(sw)

                Dim doc As New XPathDocument(New StringReader(sHtml))
                xslt.Transform(doc, Nothing, writer, Nothing)

                stream.Position = 0
                Dim reader As TextReader = New StreamReader(stream)

                sHtml = reader.ReadToEnd
                reader.Close()

            End Using

            Return sHtml
        End Function

        Public Sub SerializeToHtml(ByVal output As HtmlTextWriter)
            ' Produces the full Render output, including the once-per-page script block and the
            ' design-mode check.
            Me.Render(output)
        End Sub

        Public Function SerializeToXml() As String
            ' Reflects the current attribute store, so values set by properties or by bound data
            ' appear in the result.
            Return Me.ajaxGrid.SerializeToXml
        End Function

        Public Sub SetAttribute(ByVal Name As String, ByVal Value As String)
            Me.ajaxGrid.SetAttribute(Name, Value)
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' These overrides only pass through to WebControl and are hidden from editor listings.
        ''' BackColor, the border properties and ForeColor still feed the style attribute that
        ''' GetStyle extracts, while values such as CssClass and ToolTip do not enter the grid XML
        ''' that Render writes.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property AccessKey() As String
            Get
                Return MyBase.AccessKey
            End Get

            Set(ByVal Value As String)
                MyBase.AccessKey = Value
            End Set
        End Property

        ''' <summary>
        ''' When false, the page must call initZALVALINGrids itself; no load hook is written.
        ''' </summary>
        Public Property AutoInitializeClientGrid() As Boolean
            Get
                ' The getter registers True as the default before reading the attribute back as a
                ' Boolean, and the constructor also sets True. A page must set False to make
                ' InitializeJavascript skip the load hook.
                ajaxGrid.SetDefaultValue("autoinitializeclientgrid", True)
                Return ajaxGrid.GetBoolAttribute("autoinitializeclientgrid")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("autoinitializeclientgrid", Value)
            End Set
        End Property

        Public Property AutoKeyEnabled() As Boolean
            Get
                ajaxGrid.SetDefaultValue("autokeyenabled", True)
                ' Same pattern: True is registered as the default before the Boolean attribute is
                ' read.
                Return ajaxGrid.GetBoolAttribute("autokeyenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("autokeyenabled", Value)
            End Set
        End Property

        Public Property AutoSpecifyDataHandlerUrls() As Boolean
            Get
                ajaxGrid.SetDefaultValue("autospecifydatahandlerurls", True)
                ' Checked by Render before it fills in empty GetHandlerUrl and SaveHandlerUrl
                ' values with the current page's file name.
                Return ajaxGrid.GetBoolAttribute("autospecifydatahandlerurls")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("autospecifydatahandlerurls", Value)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackColor() As Drawing.Color
            Get
                Return MyBase.BackColor
            End Get

            Set(ByVal Value As Drawing.Color)
                MyBase.BackColor = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BorderColor() As Drawing.Color
            Get
                Return MyBase.BorderColor
            End Get

            Set(ByVal Value As Drawing.Color)
                MyBase.BorderColor = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
            Get
                Return MyBase.BorderStyle
            End Get

            Set(ByVal Value As System.Web.UI.WebControls.BorderStyle)
                MyBase.BorderStyle = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BorderWidth() As Unit
            Get
                Return MyBase.BorderWidth
            End Get

            Set(ByVal Value As Unit)
                MyBase.BorderWidth = Value
            End Set
        End Property

        <Description("The Column Indicator property shows or hides the headers. By default it's true, so the headers are shown. True if column headers should be shown and false otherwise.")> _
        Public Property ColumnIndicatorsEnabled() As Boolean
            Get
                ' Stored under "columnindicatorsenabled", with True registered as its default.
                ajaxGrid.SetDefaultValue("columnindicatorsenabled", True)
                Return ajaxGrid.GetBoolAttribute("columnindicatorsenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("columnindicatorsenabled", Value)
            End Set
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True), Category("Appearance"), Editor(GetType(Components.Grid.ColumnsCollectionEditor), GetType(Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property Columns() As Components.Grid.Columns
            Get
                ' The live collection inside GetBoolAttribute's owner, GridBase; it is filled from
                ' declarative markup by DeserializeChildren and edited at design time through
                ' ColumnsCollectionEditor.
                Return Me.ajaxGrid.Columns
            End Get
        End Property

        <Description("CopyEnabled allows data to be copied from the grid though the toolbar button or by user pressing ctrl + c Specifies if the Grid supports the copy operation or not.")> _
        Public Property CopyEnabled() As Boolean
            Get
                ' True is registered as the default before the Boolean is read.
                Me.ajaxGrid.SetDefaultValue("copyenabled", True)
                Return Me.ajaxGrid.GetBoolAttribute("copyenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("copyenabled", Value)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property CssClass() As String
            Get
                Return MyBase.CssClass
            End Get

            Set(ByVal Value As String)
                MyBase.CssClass = Value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the data source id.
        ''' </summary>
        ''' <value>
        '''     The data source id.
        ''' </value>
        Public Property DataSourceId() As String
            Get
                ' A plain attribute pass-through with no default; the data sources themselves live
                ' in DataSources.
                Return Me.ajaxGrid.GetAttribute("datasourceid")
            End Get
            Set(ByVal value As String)
                Me.ajaxGrid.SetAttribute("datasourceid", value)
            End Set
        End Property

        Public ReadOnly Property DataSources() As Components.Model.DataSources
            Get
                ' The same collection OnGet and Render bind into; PrimaryData is the "_default"
                ' source that ParseHttpRequest fills from posted XML.
                Return ajaxGrid.DataSources
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Enabled() As Boolean
            Get
                Return MyBase.Enabled
            End Get

            Set(ByVal Value As Boolean)
                MyBase.Enabled = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property EnableViewState() As Boolean
            Get
                Return MyBase.EnableViewState
            End Get

            Set(ByVal Value As Boolean)
                MyBase.EnableViewState = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides ReadOnly Property Font() As System.Web.UI.WebControls.FontInfo
            Get
                Return MyBase.Font
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ForeColor() As Drawing.Color
            Get
                Return MyBase.ForeColor
            End Get

            Set(ByVal Value As Drawing.Color)
                MyBase.ForeColor = Value
            End Set
        End Property

        <Description("The number of frozen columns on the left side. These columns will be scroll vertically but will remain locked when horizontal scrolling.")> _
        Public Property FrozenLeftColumnCount() As Integer
            Get
                ' No default is registered here, unlike the Boolean flags.
                Return ajaxGrid.GetIntAttribute("frozenleftcolumncount")
            End Get

            Set(ByVal Value As Integer)
                ajaxGrid.SetAttribute("frozenleftcolumncount", Value)
            End Set
        End Property

        <Description("The GetHandler property specifies the file name and path of the GetHandler for the grid. Specifies the server-side resource (via a URL) that will handle serving the data. ")> _
        Public Property GetHandlerUrl() As String
            Get
                ' Stored under "gethandler". Render fills it from the page file name when it is
                ' empty and AutoSpecifyDataHandlerUrls is true.
                Return ajaxGrid.GetAttribute("gethandler")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("gethandler", Value)
            End Set
        End Property

        ''' <summary>
        '''     Gets a value indicating whether the control is in design mode.
        ''' </summary>
        ''' <value>
        '''     true if this instance is design mode; otherwise, false.
        ''' </value>
        Friend ReadOnly Property InDesignMode() As Boolean
            Get
                ' Site is non-Nothing only when the control is sited in a host such as a designer;
                ' at run time this is False and Render writes output.
                Return Me.Site IsNot Nothing AndAlso Me.Site.DesignMode
            End Get
        End Property

        ''' <summary>
        ''' Specifies physical path of the javascript file
        ''' </summary>
        <DefaultValue("mimevex.grid.js")> _
        Public Property JavaScriptFileUrl() As String
            Get
                ' When Nothing or blank, InitializeJavascript falls back to mimevex.grid.js; the
                ' constructor does not set this value.
                Return ajaxGrid.GetAttribute("javascriptfileurl")
            End Get
            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("javascriptfileurl", Value)
            End Set
        End Property

        <Description("The KeyGenerator property is a unique key for new records. If a KeyGenerator is not specified, a unique numeric key will be generated by the Grid based on a random number and the system date / time Javascript code that, when run, should return a unique key for new records. If a KeyGenerator is not specified, a unique numeric key will be generated by the Grid based on a random number and the system date/time.  This function is used when new records are inserted into the grid. It is the responsibility of the developer to ensure that keys can be reconciled with the server-side datasource. The value returned by the specified KeyGenerator will be cast to a string before it is place into the XML updategram for transmission to the SaveHandler. ")> _
        Public Property KeyGenerator() As String
            Get
                ' Kept verbatim as a script string in the grid's attributes and serialized with
                ' them.
                Return ajaxGrid.GetAttribute("keygenerator")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("keygenerator", Value)
            End Set
        End Property

        Public Property LastError() As String
            Get
                ' A plain string attribute with no default, serialized with the rest of the grid.
                Return ajaxGrid.GetAttribute("lasterror")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("lasterror", Value)
            End Set
        End Property

        <Description("Specifies how the grid will attempt to determine the final row.  When set to 'Peek' the grid will poll the server every second in a binary search.  When set to 'Leap' the grid will increase its size when the user has scrolled to the bottom and not found the end of the data.")> _
        Public Property LiveScrollingMode() As Components.Grid.LiveScrollingModeType
            Get
                If Me.ajaxGrid.GetAttribute("livescrollingmode") Is Nothing Then
                    ' An absent attribute reads as Leap. The setter stores lower-case names, and
                    ' the getter parses ignoring case, so Peek round-trips through "peek".
                    Return Components.Grid.LiveScrollingModeType.Leap
                Else
                    Return [Enum].Parse(GetType(Components.Grid.LiveScrollingModeType), Me.ajaxGrid.GetAttribute("livescrollingmode"), True)
                End If
            End Get

            Set(ByVal Value As Components.Grid.LiveScrollingModeType)
                Me.ajaxGrid.SetAttribute("livescrollingmode", Value.ToString.ToLower)
            End Set
        End Property

        Public Property Mode() As ModeType
            Get
                Dim sMode As String = Me.GetAttribute("mode")
                If sMode IsNot Nothing AndAlso sMode <> "" Then
                    ' An empty string also reads as Standard; any other text must match a ModeType
                    ' name ignoring case, or Enum.Parse throws.
                    Return [Enum].Parse(GetType(ModeType), sMode, True)
                Else
                    Return ModeType.Standard
                End If
            End Get
            Set(ByVal Value As ModeType)
                ' The constructor sets this to Standard, which is stored as "standard".
                Me.SetAttribute("mode", Value.ToString.ToLower)
            End Set
        End Property

        <Description("Javascript code that is run after copying data from the grid."), Category("Client-side Events")> _
        Public Property OnAfterCopyEvent() As String
            Get
                ' Each of these client event properties stores raw JavaScript text under its own
                ' lower-case attribute name, which is serialized with the grid.
                Return Me.ajaxGrid.GetAttribute("onaftercopyevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onaftercopyevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run after pasting data to the grid."), Category("Client-side Events")> _
        Public Property OnAfterPasteEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onafterpasteevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onafterpasteevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run after pasting data to the grid."), Category("Client-side Events")> _
        Public Property OnAfterRowDeleteEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onafterrowdeleteevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onafterrowdeleteevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run after a row is inserted."), Category("Client-side Events")> _
        Public Property OnAfterRowInsertEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onafterrowinsertevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onafterrowinsertevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run after saving data of the grid has been completed. You can use this function to build your own saving animation which hides itself after saving is completed."), Category("Client-side Events")> _
        Public Property OnAfterSaveEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onaftersaveevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onaftersaveevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before any cell is put into edit mode. If the code evaluates to false, edit mode is exited. This function can be used to customize the editability of a specific cell instead of relying on the Editable property which constrains the whole column. Editing capability for individual columns can specified with the Editable attribute in column definitions for the Grid"), Category("Client-side Events")> _
        Public Property OnBeforeCellEditEvent() As String
            Get
                Return ajaxGrid.GetAttribute("onbeforecelleditevent")
            End Get
            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("onbeforecelleditevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before copying data from the grid. If the code evaluates to false, copy is not executed. "), Category("Client-side Events")> _
        Public Property OnBeforeCopyEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onbeforecopyevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onbeforecopyevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before pasting data to the grid. If the event evaluates to false, paste is not executed."), Category("Client-side Events")> _
        Public Property OnBeforePasteEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onbeforepasteevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onbeforepasteevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before a row is deleted. It must evaluate to a Boolean value to indicate whether a row should really be deleted. If event does not evaluate to true, the row is not deleted and the OnAfterRowDeleteEvent event is not triggered."), Category("Client-side Events")> _
        Public Property OnBeforeRowDeleteEvent() As String
            Get
                Return ajaxGrid.GetAttribute("onbeforerowdeleteevent")
            End Get
            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("onbeforerowdeleteevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before a row is inserted."), Category("Client-side Events")> _
        Public Property OnBeforeRowInsertEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onbeforerowinsertevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onbeforerowinsertevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run before saving data of the grid is executed. If the code evaluates to false, save is not executed. "), Category("Client-side Events")> _
        Public Property OnBeforeSaveEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onbeforesaveevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onbeforesaveevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run when the user clicks a cell."), Category("Client-side Events")> _
        Public Property OnCellClickEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("oncellclickevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("oncellclickevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run when a cell has been modified."), Category("Client-side Events")> _
        Public Property OnCellUpdateEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("oncellupdateevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("oncellupdateevent", Value)
            End Set
        End Property

        <Description(""), Category("Client-side Events")> _
        Property OnCellValidateEvent() As String
            Get
                ' With no access modifier, a VB class property is Public, like its neighbours.
                Return ajaxGrid.GetAttribute("oncellvalidateevent")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("oncellvalidateevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run when an error occurs. "), Category("Client-side Events")> _
        Public Property OnErrorEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onerrorevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onerrorevent", Value)
            End Set
        End Property

        <Description("Javascript code that is run when row focus changes."), Category("Client-side Events")> _
        Public Property OnRowBlurEvent() As String
            Get
                Return Me.ajaxGrid.GetAttribute("onrowblurevent")
            End Get
            Set(ByVal Value As String)
                Me.ajaxGrid.SetAttribute("onrowblurevent", Value)
            End Set
        End Property

        ''' <summary>
        ''' Sets the absolute row-number of the last row.
        ''' </summary>
        Public Property PrimaryDatasourceSize() As Long
            Get
                ' Held as a GridBase property rather than in the string attribute store.
                Return ajaxGrid.PrimaryDatasourceSize
            End Get
            Set(ByVal Value As Long)
                ajaxGrid.PrimaryDatasourceSize = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the kind of request directed at the grid control.
        ''' </summary>
        Public Property RequestType() As Components.Grid.GridRequestType
            Get
                ' Set only by OnInit; remains None when the request is not aimed at this
                ' grid.
                Return _requestType
            End Get
            Set(ByVal Value As Components.Grid.GridRequestType)
                ' Normally written by OnInit; OnLoad does not read this value when choosing
                ' between GET and SAVE.
                _requestType = Value
            End Set
        End Property

        <Description("The RowDeleteEnabled property enables deleting of rows so that the user can delete selected rows with the toolbar buttons or keyboard. Specifies whether the grid allows rows to be deleted by the user. The built-in toolbar button for deleting a row does not insert a row either if this property is set to false. If this is set to false, then the button for deleting rows will be disabled.")> _
        Public Property RowDeleteEnabled() As Boolean
            Get
                ajaxGrid.SetDefaultValue("rowdeleteenabled", True)
                Return ajaxGrid.GetBoolAttribute("rowdeleteenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("rowdeleteenabled", Value)
            End Set
        End Property

        <Description("Specifies whether the entire row highlights when the mouse if over the row.")> _
        Public Property RowHighlightEnabled() As Boolean
            Get
                ' Unlike the other row flags, this defaults to False.
                ajaxGrid.SetDefaultValue("rowhighlightenabled", False)
                Return ajaxGrid.GetBoolAttribute("rowhighlightenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("rowhighlightenabled", Value)
            End Set
        End Property

        <Description("Specifies whether the grid allows rows to be inserted by the user. The built-in toolbar button for inserting a row does not insert a row either if this property is set to false. Setting this property to true will enable row insertion.")> _
        Public Property RowInsertEnabled() As Boolean
            Get
                ajaxGrid.SetDefaultValue("rowinsertenabled", True)
                Return ajaxGrid.GetBoolAttribute("rowinsertenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("rowinsertenabled", Value)
            End Set
        End Property

        <Description("The RowsPerPage property sets the number of viewable rows in the Grid pane. Specifies the size of the default size of the data pages to request from the server. The number of rows per paging request. Page size should be kept to less than 100 records to ensure good performance.  This is not used if the PagingMode is set to none. See PagingMode for more information.")> _
        Public Property RowsPerPage() As Integer
            Get
                ' 20 is registered as the default. Render uses this value as the page size of the
                ' initial GetData call.
                ajaxGrid.SetDefaultValue("rowsperpage", 20)
                Return ajaxGrid.GetIntAttribute("rowsperpage")
            End Get

            Set(ByVal Value As Integer)
                ajaxGrid.SetAttribute("rowsperpage", Value)
            End Set
        End Property

        <Description("The SaveHandler property specifies the file name and path of the SaveHandler for the grid. Specifies the server-side resource (via a URL) that will handle saving the data.")> _
        Public Property SaveHandlerUrl() As String
            Get
                ' Stored under "savehandler" and filled by Render like GetHandlerUrl.
                Return ajaxGrid.GetAttribute("savehandler")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("savehandler", Value)
            End Set
        End Property

        ''' <summary>
        ''' Specifies physical path of the stylesheet file.
        ''' </summary>
        <DefaultValue("styles/ebagrids/zalvalin.css")> _
        Public Property StylesheetUrl() As String
            Get
                ' The constructor sets this to styles/mimevex/mimevex.grid.css when no value is
                ' stored; InitializeJavascript writes a link only for a non-blank value.
                Return ajaxGrid.GetAttribute("stylesheeturl")
            End Get

            Set(ByVal Value As String)
                ajaxGrid.SetAttribute("stylesheeturl", Value)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property TabIndex() As Short
            Get
                Return MyBase.TabIndex
            End Get

            Set(ByVal Value As Short)
                MyBase.TabIndex = Value
            End Set
        End Property

        <Description("The ToolbarEnabled shows or hides the Grid's tool bar for the end user. The tool bar contains buttons for standard grid operations such as: inserting rows, deleting rows, copy, paste, etc... True if toolbar should be shown and false otherwise. If the paging mode is set to standard, then the pagingToolbar will be shown as well as the standardToolbar.")> _
        Public Property ToolbarEnabled() As Boolean
            Get
                ' True is registered as the default before the Boolean is read.
                ajaxGrid.SetDefaultValue("toolbarenabled", True)
                Return ajaxGrid.GetBoolAttribute("toolbarenabled")
            End Get

            Set(ByVal Value As Boolean)
                ajaxGrid.SetAttribute("toolbarenabled", Value)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ToolTip() As String
            Get
                Return MyBase.ToolTip
            End Get

            Set(ByVal Value As String)
                MyBase.ToolTip = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get

            Set(ByVal Value As Boolean)
                MyBase.Visible = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the current state of the control as an XmlNode.
        ''' </summary>
        Public ReadOnly Property XmlNode() As XmlNode
            Get
                ' Exposes GridBase's own node for the current state, so changes made through the
                ' properties appear in it.
                Return ajaxGrid.XmlNode
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The last posted grid XML captured by ParseHttpRequest, or Nothing when the body failed
        ''' to parse. It is Protected, so derived controls can inspect what the client sent.
        ''' </summary>
        Protected xmlGridState As String

    End Class
End Namespace
