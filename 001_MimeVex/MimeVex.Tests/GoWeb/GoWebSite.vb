Imports System.Drawing
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports MimeVex.GoWeb
Imports MimeVex.Tests.Upload

''' <summary>
''' A test site for GoView run in-process: GoPage.aspx (a GoView "view" and a GoOverview "ov"
''' observing it), the image handler mapped at GoWebImage.aspx as the demo site maps it, the image
''' page class at ImagePage.aspx, and GoState.aspx, which lists the session's views.
''' </summary>
Public Class GoWebSite
    ''' <summary>
    ''' Shared by every GoWebSite instance, so all tests in the process reuse one hosted
    ''' application; Host creates it on first use.
    ''' </summary>
    Private Shared _host As ControlsPageHost

    ''' <summary>
    ''' This text becomes the site's web.config. Event validation is off so that hand-built
    ''' postbacks with any __EVENTARGUMENT are accepted. GET requests for GoWebImage.aspx go to the
    ''' library's image handler and GET requests for GoState.aspx go to GoWebStateHandler, so
    ''' neither path needs an .aspx file.
    ''' </summary>
    Public Const WebConfig As String =
        "<?xml version=""1.0""?>" & vbLf &
        "<configuration><system.web><compilation debug=""false"" /><pages enableEventValidation=""false"" /><httpHandlers>" & vbLf &
        "<add verb=""GET"" path=""GoWebImage.aspx"" type=""MimeVex.GoWeb.GoWebImageHandler, MimeVex""/>" & vbLf &
        "<add verb=""GET"" path=""GoState.aspx"" type=""MimeVex.Tests.GoWebStateHandler, MimeVex.Tests""/>" & vbLf &
        "</httpHandlers></system.web></configuration>"

    ''' <summary>
    ''' The session cookie, in the form "ASP.NET_SessionId=value", is sent with every later request.
    ''' It is kept per instance, so each new GoWebSite starts its own session.
    ''' </summary>
    Public Cookie As String

    Friend Shared Function Host() As ControlsPageHost
        ' Locking on the type makes concurrent callers share one started host instead of racing to
        ' create two.
        SyncLock GetType(GoWebSite)
            If _host Is Nothing Then _host = StartHost()
        End SyncLock
        Return _host
    End Function

    Private Shared Function StartHost() As ControlsPageHost
        Dim dir As String = SiteHost.NewFolder("goweb-site", Nothing)
        ' Both the config and the .aspx pages must be in the folder before the application is
        ' created over it.
        File.WriteAllText(Path.Combine(dir, "web.config"), WebConfig)
        File.WriteAllText(Path.Combine(dir, "GoPage.aspx"), "<%@ Page Language=""C#"" Inherits=""MimeVex.Tests.GoWebTestPage"" %>")
        File.WriteAllText(Path.Combine(dir, "ImagePage.aspx"), "<%@ Page Language=""C#"" Inherits=""MimeVex.GoWeb.GoWebImage"" %>")
        Return CType(HostedApp.Create(GetType(ControlsPageHost), dir), ControlsPageHost)
    End Function

    ''' <summary>A GET, or a form POST of name/value pairs; keeps the session cookie.</summary>
    Public Function Request(ByVal page As String, ByVal query As String, Optional ByVal fields As String() = Nothing) As HostResponse
        Dim body As Byte() = Nothing
        If fields IsNot Nothing Then
            Dim sb As New StringBuilder()
            ' Fields are read as name, value pairs at even and odd positions. For example, {"a",
            ' "x y"} gives the body "a=x+y".
            For i As Integer = 0 To fields.Length - 1 Step 2
                If sb.Length > 0 Then sb.Append("&")
                sb.Append(HttpUtility.UrlEncode(fields(i))).Append("=").Append(HttpUtility.UrlEncode(fields(i + 1)))
            Next
            ' When there are no fields the body stays Nothing, which is the GET case the summary
            ' describes.
            body = Encoding.ASCII.GetBytes(sb.ToString())
        End If
        Dim r As HostResponse = Host().Run(page, query, body, Nothing, Nothing, Cookie, 80)
        For Each h As String In r.Headers
            ' "Set-Cookie: " is 12 characters long. So "Set-Cookie: ASP.NET_SessionId=abc; path=/"
            ' becomes "ASP.NET_SessionId=abc" once the attributes after ';' are dropped.
            If h.StartsWith("Set-Cookie: ASP.NET_SessionId=", StringComparison.OrdinalIgnoreCase) Then Cookie = h.Substring(12).Split(";"c)(0)
        Next
        Return r
    End Function

    ''' <summary>Posts a GoView event back from the page last shown (html).</summary>
    Public Function PostBack(ByVal html As String, ByVal target As String, ByVal args As String) As HostResponse
        ' The hidden __VIEWSTATE value is HTML-attribute encoded in the page. It is decoded here
        ' and URL-encoded again by Request. If the field is missing, an empty view state is
        ' posted.
        Dim vs As Match = Regex.Match(html, "id=""__VIEWSTATE"" value=""([^""]*)""")
        Return Request("GoPage.aspx", "", New String() {"__EVENTTARGET", target, "__EVENTARGUMENT", args, "__VIEWSTATE", If(vs.Success, HttpUtility.HtmlDecode(vs.Groups(1).Value), "")})
    End Function

    ''' <summary>The session lines of GoState.aspx, by their first field.</summary>
    Public Function State() As Dictionary(Of String, String())
        Dim d As New Dictionary(Of String, String())()
        ' Splitting on LF leaves an empty string after the final newline, and the length check
        ' skips it.
        For Each line As String In Request("GoState.aspx", "").Text.Split(ControlChars.Lf)
            If line.Length > 0 Then
                Dim f As String() = line.Split("|"c)
                ' Each line is keyed by its first field, and a later line with the same key
                ' replaces an earlier one. For example, "clip|none" gives d("clip")(1) = "none".
                d(f(0)) = f
            End If
        Next
        Return d
    End Function

    Public Shared Function ToBitmap(ByVal r As HostResponse) As Bitmap
        Return New Bitmap(New MemoryStream(r.Body))
    End Function
End Class

''' <summary>
''' The test page: a GoView (NoPost with ?nopost=1) whose SessionStarted fills the document, an
''' overview observing it, the view's events logged to the session, and edit commands as page
''' methods that menu events and "evt" requests reach by name.
''' </summary>
Public Class GoWebTestPage
    Inherits Page

    Public View As GoView
    Public Overview As GoOverview

    ''' <summary>
    ''' The form, view and overview are built during Init so they exist before view state is loaded
    ''' and postback events are raised.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        Dim form As New HtmlForm()
        form.ID = "f"
        Controls.Add(form)
        View = New GoView()
        View.ID = "view"
        View.Width = Unit.Pixel(400)
        View.Height = Unit.Pixel(300)
        ' NoPost is set per request, so a plain GoPage.aspx GET gives a postback view and
        ' ?nopost=1 gives a NoPost view.
        View.NoPost = (Request.QueryString("nopost") = "1")
        ' Fill runs only when the view raises SessionStarted. The tests show that a later GET
        ' finding the view in the session logs no second "started".
        AddHandler View.SessionStarted, AddressOf Fill
        ' The logged name is the type of the object hit. A click on node A logs "HandRectangle"
        ' because its rectangle is the hit object.
        AddHandler View.ObjectSingleClicked, Sub(s, a) Log("single " & a.GoObject.GetType().Name)
        AddHandler View.ObjectDoubleClicked, Sub(s, a) Log("double " & a.GoObject.GetType().Name)
        AddHandler View.ObjectContextClicked, Sub(s, a) Log("context " & a.GoObject.GetType().Name)
        AddHandler View.BackgroundSingleClicked, Sub(s, a) Log("background")
        AddHandler View.SelectionMoved, Sub(s, a) Log("moved")
        AddHandler View.ObjectResized, Sub(s, a) Log("resized")
        AddHandler View.LinkCreated, Sub(s, a) Log("linked")
        form.Controls.Add(View)
        Overview = New GoOverview()
        Overview.ID = "ov"
        Overview.Width = Unit.Pixel(200)
        Overview.Height = Unit.Pixel(150)
        form.Controls.Add(Overview)
    End Sub

    ''' <summary>The overview needs its observed view before the controls load.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Overview.Observed = View
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        MyBase.Render(writer)
        ' The log is written after the page's own markup and is HTML-encoded, so the ';'-separated
        ' entries appear verbatim inside the pre element.
        writer.Write("<pre id=""log"">" & HttpUtility.HtmlEncode(CStr(Session("log"))) & "</pre>")
        ' ?drive= (kept in the session across postbacks) adds GoWebChromiumTests' driver script
        If Request.QueryString("drive") IsNot Nothing Then Session("drive") = Request.QueryString("drive")
        ' Reading the value back from the session keeps the driver script on postbacks that carry
        ' no ?drive=.
        Dim drive As String = CStr(Session("drive"))
        If drive IsNot Nothing Then writer.Write("<script type=""text/javascript"">" & If(drive = "post", GoWebChromiumTests.PostBackDriver, GoWebChromiumTests.NoPostDriver) & "</script>")
    End Sub

    Public Shared Sub Log(ByVal s As String)
        Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
        ' The first entry starts from an empty log (CStr of Nothing concatenates as ""). Going
        ' through HttpContext.Current lets TipNode.Hit log without a reference to the page.
        session("log") = CStr(session("log")) & s & ";"
    End Sub

    ''' <summary>Node A (TipNode) at 20,20 and node B at 200,150 on a 2000 x 2000 document.</summary>
    Private Sub Fill(ByVal sender As Object, ByVal e As EventArgs)
        Log("started")
        Dim doc As GoDocument = View.Document
        doc.Size = New SizeF(2000, 2000)
        Dim a As New TipNode()
        Dim r As New HandRectangle()
        ' The rectangle covers doc x 20..80 and y 20..50, which is where the tests click at view
        ' 40,40.
        r.Bounds = New RectangleF(20, 20, 60, 30)
        r.Brush = Brushes.Blue
        a.Add(r)
        doc.Add(a)
        Dim b As GoNode = GoWebGestureTests.MakeNode(doc, 200, 150)
        ' MakeNode's first child is recoloured so node B can be told apart from A by pixel colour.
        CType(b.First, GoShape).Brush = Brushes.Red
        ' The undo manager is attached only after both nodes are in the document, so their
        ' insertion happens before any undo manager exists.
        doc.UndoManager = New GoUndoManager()
    End Sub

    Public Sub DoCopy(ByVal sender As Object, ByVal e As EventArgs)
        View.EditCopy()
    End Sub

    Public Sub DoCut(ByVal sender As Object, ByVal e As EventArgs)
        View.EditCut()
    End Sub

    Public Sub DoPaste(ByVal sender As Object, ByVal e As EventArgs)
        View.EditPaste()
    End Sub

    Public Sub DoDelete(ByVal sender As Object, ByVal e As EventArgs)
        View.EditDelete()
    End Sub

    Public Sub DoUndo(ByVal sender As Object, ByVal e As EventArgs)
        ' DoUndo and DoRedo use the undo manager that Fill attaches to the document.
        View.Document.UndoManager.Undo()
    End Sub

    Public Sub DoRedo(ByVal sender As Object, ByVal e As EventArgs)
        View.Document.UndoManager.Redo()
    End Sub
End Class

''' <summary>A rectangle with a hand cursor.</summary>
<Serializable()> _
Public Class HandRectangle
    Inherits GoRectangle

    Public Overrides Function GetCursorName(ByVal view As GoView) As String
        Return "Hand"
    End Function
End Class

''' <summary>A node with a tooltip, a context menu whose item calls Hit, and a part info.</summary>
<Serializable()> _
Public Class TipNode
    Inherits GoNode

    Public Overrides Function GetToolTip(ByVal view As GoView) As String
        Return "tip A"
    End Function

    Public Overrides Function GetContextMenu(ByVal view As GoView) As GoContextMenu
        Dim m As New GoContextMenu(view)
        ' The item is bound to Hit on this node instance. The tests reach it as "TipNode.Hit" only
        ' at a point over this node.
        m.MenuItems.Add(New MimeVex.GoWeb.MenuItem("Hit", AddressOf Hit))
        Return m
    End Function

    Public Overrides Function GetPartInfo(ByVal view As GoView, ByVal renderer As IGoPartInfoRenderer) As GoPartInfo
        Dim info As New GoPartInfo(renderer)
        ' The ID and Text are rendered into the page as the part info's fields
        ' ("{ID:'A',Text:'node A'}" in the tests).
        info.ID = "A"
        info.Text = "node A"
        Return info
    End Function

    Public Sub Hit(ByVal sender As Object, ByVal e As EventArgs)
        GoWebTestPage.Log("hit")
    End Sub
End Class

''' <summary>
''' Lists the session: one line per stored view (id|type|objects|selected|docX,docY|x,y of each
''' object), then clip|objects and log|text.
''' </summary>
Public Class GoWebStateHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' Returning False means the runtime creates a new handler for each request.
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' Views are stored in the session under this key, as a Hashtable from view id (such as
        ' "__GoPage_aspx_view") to GoView.
        Dim views As Hashtable = TryCast(context.Session("MimeVex.GoWeb.GoViews"), Hashtable)
        If views IsNot Nothing Then
            For Each key As String In views.Keys
                Dim v As GoView = CType(views(key), GoView)
                Dim sb As New StringBuilder()
                ' The field order is fixed: 0 id, 1 type, 2 object count, 3 selection count, 4 doc
                ' position, and from 5 on each object's left,top. The tests read these fields by
                ' index.
                sb.Append(key).Append("|").Append(v.GetType().Name).Append("|").Append(v.Document.Count).Append("|").Append(v.Selection.Count)
                ' The invariant culture keeps a '.' decimal point, so the ',' separator between
                ' the coordinates stays unambiguous.
                sb.Append("|").Append(String.Format(ci, "{0},{1}", v.DocPosition.X, v.DocPosition.Y))
                For Each o As GoObject In v.Document
                    sb.Append("|").Append(String.Format(ci, "{0},{1}", o.Left, o.Top))
                Next
                context.Response.Write(sb.ToString() & vbLf)
            Next
        End If
        Dim clip As GoDocument = TryCast(context.Session("MimeVex.GoWeb.Clipboard"), GoDocument)
        ' "none" means no clipboard document is in the session yet. Otherwise the count of objects
        ' copied or cut is written.
        context.Response.Write("clip|" & If(clip Is Nothing, "none", clip.Count.ToString(ci)) & vbLf)
        context.Response.Write("log|" & CStr(context.Session("log")) & vbLf)
    End Sub
End Class
