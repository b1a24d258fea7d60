Imports System.Collections.Specialized
Imports System.Diagnostics
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Starts the program as the README does (.ci/start: fastcgi-mono-server4 behind nginx on
''' 127.0.0.1, other ports) and stops it with a TERM. The site must be built (.ci/test does).
''' </summary>
Public Class DemoSiteFixture
    Implements IDisposable

    ''' <summary>
    ''' The site is served on this port, which goes to .ci/start as PORT and into BaseUrl; FCGI_PORT
    ''' below is a second, separate port, so the two must differ.
    ''' </summary>
    Public Const Port As Integer = 18413
    ''' <summary>
    ''' BaseUrl ends in a slash, so page paths such as "NPOI/_Default.aspx" append directly, and
    ''' Get_("") fetches the Demos start page itself.
    ''' </summary>
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & Port & "/Demos/"
    ''' <summary>
    ''' The bash process running .ci/start; Dispose sends TERM to its id, and each Start replaces it
    ''' with the new process.
    ''' </summary>
    Private _site As Process

    Public Sub New()
        ' Waiting on the grid page here means the site has already answered that page once before
        ' any test sends a postback to it.
        Start("NPOI/_Default.aspx")
    End Sub

    ''' <summary>
    ''' Stops the site and starts it again, waiting on the start page so that the grid page is
    ''' not loaded in between.
    ''' </summary>
    Public Sub Restart()
        Dispose()
        ' Until this call assigns the new process, _site still refers to the one Dispose stopped.
        Start("")
    End Sub

    Private Sub Start(ByVal firstPage As String)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries' folder to the first folder holding .ci/start; the
        ' TrimEnd is needed because BaseDirectory ends with a separator, and
        ' GetDirectoryName("/r/bin/Debug/") would give "/r/bin/Debug" back instead of "/r/bin".
        While Not File.Exists(Path.Combine(root, ".ci/start"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim info As New ProcessStartInfo("bash", ".ci/start")
        info.WorkingDirectory = root
        ' EnvironmentVariables only reach the child process when UseShellExecute is False.
        info.UseShellExecute = False
        info.EnvironmentVariables("PORT") = CStr(Port)
        info.EnvironmentVariables("FCGI_PORT") = "19413"
        info.EnvironmentVariables("NOBUILD") = "1"
        _site = Process.Start(info)
        ' The first request compiles the pages.
        Dim deadline As Date = Date.Now.AddMinutes(4)
        ' Retries once a second: a WebException, whether a refused connection while the site
        ' starts or an error status, is retried until four minutes have passed and then rethrown;
        ' other exceptions escape at once.
        Do
            Try
                Get_(firstPage)
                Exit Do
            Catch ex As WebException
                If Date.Now > deadline Then Throw
                Threading.Thread.Sleep(1000)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Non-success statuses surface from DownloadString as WebException, which the retry loop in
    ''' Start depends on.
    ''' </summary>
    Public Function Get_(ByVal page As String) As String
        Using client As New WebClient
            Return client.DownloadString(BaseUrl & page)
        End Using
    End Function

    ''' <summary>
    ''' Posts the page back as the grid's links do.
    ''' </summary>
    Public Function PostBack(ByVal html As String, ByVal argument As String, Optional ByVal target As String = "Grid1") As String
        ' __EVENTTARGET and __EVENTARGUMENT are the two fields that decide which control handles
        ' the postback and with what argument; an empty target makes it a postback not aimed at
        ' the grid.
        Dim fields As New NameValueCollection
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        Using client As New WebClient
            ' WebClient.Encoding is used both to encode the posted string and to decode the
            ' returned page.
            client.Encoding = System.Text.Encoding.UTF8
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            ' Always posts to the grid page, with a body built by FormOf from the earlier html and
            ' the two fields, so the post carries what that page rendered.
            Return client.UploadString(BaseUrl & "NPOI/_Default.aspx", ControlsSiteFixture.FormOf(html, fields))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waits for kill itself to finish, then up to 30 seconds for the script to exit; the
        ' result of that wait is not checked.
        Process.Start("kill", "-TERM " & _site.Id).WaitForExit()
        _site.WaitForExit(30000)
    End Sub
End Class

''' <summary>
''' xUnit builds one DemoSiteFixture for the whole class, so every test here talks to the same
''' running site, and Restart in one test also affects the tests after it.
''' </summary>
Public Class DemoSiteTests
    Implements IClassFixture(Of DemoSiteFixture)

    Private ReadOnly _site As DemoSiteFixture

    Public Sub New(ByVal site As DemoSiteFixture)
        _site = site
    End Sub

    ''' <summary>
    ''' The ChildId cells of the grid's rows, in page order.
    ''' </summary>
    Private Shared Function GridIds(ByVal html As String) As String
        ' Starts the search at the grid's table, so six-digit cells earlier in the page are
        ' skipped; a page without that table makes IndexOf return -1 and Substring throw.
        Dim grid As String = html.Substring(html.IndexOf("<table id=""Grid1"""))
        Dim ids As New List(Of String)
        ' Only cells holding exactly six digits, written as a bare <td>, are read as ids.
        For Each m As Match In Regex.Matches(grid, "<td>(\d{6})</td>")
            ids.Add(m.Groups(1).Value)
        Next
        Return String.Join(",", ids)
    End Function

    Private Shared Function Between(ByVal html As String, ByVal start As String, ByVal [end] As String) As String
        ' Takes the text after the first occurrence of start, up to the next occurrence of end;
        ' for example, Between("<a>x</a>", "<a>", "</a>") gives i = 3, and the end tag at 4 yields
        ' "x".
        Dim i As Integer = html.IndexOf(start) + start.Length
        Return html.Substring(i, html.IndexOf([end], i) - i)
    End Function

    <Fact>
    Public Sub GridExpandsDownToTheFourthLevel()
        Dim html As String = _site.Get_("NPOI/_Default.aspx")
        Assert.Equal("001000,002000", GridIds(html))
        ' The argument is "expand:" plus the slash-separated key path from a top-level row down to
        ' the row to open.
        html = _site.PostBack(html, "expand:002000")
        Assert.Equal("001000,002000,002001", GridIds(html))
        html = _site.PostBack(html, "expand:002000/002001")
        html = _site.PostBack(html, "expand:002000/002001/002002")
        ' Opening 002000, then 002001, then 002002 leaves rows at four depths, with the last
        ' expand adding 002003 to 002005.
        Assert.Equal("001000,002000,002001,002002,002003,002004,002005", GridIds(html))
        ' Collapsing the top row hides its whole subtree, not just its first level.
        html = _site.PostBack(html, "collapse:002000")
        Assert.Equal("001000,002000", GridIds(html))
    End Sub

    <Fact>
    Public Sub GridSortsAscendingThenDescendingAndPages()
        Dim html As String = _site.Get_("NPOI/_Default.aspx")
        ' The grid has four top rows, two to a page: the first sort click shows the ascending
        ' order's first page, the second click reverses it, and page:1 is the zero-based second
        ' page of that reversed order.
        html = _site.PostBack(html, "sort:UserName")
        Assert.Equal("002000,004000", GridIds(html))
        html = _site.PostBack(html, "sort:UserName")
        Assert.Equal("001000,003000", GridIds(html))
        html = _site.PostBack(html, "page:1")
        Assert.Equal("004000,002000", GridIds(html))
        ' A postback from elsewhere on the page binds the grid again, as it was.
        html = _site.PostBack(html, "", "")
        Assert.Equal("004000,002000", GridIds(html))
    End Sub

    <Fact>
    Public Sub GridPagesOnAPostBackAfterTheSiteRestarts()
        Dim html As String = _site.Get_("NPOI/_Default.aspx")
        _site.Restart()
        ' The html was rendered by the process that Restart stopped; the postback must still page
        ' it, here in the default order, whose second page is 003000,004000.
        html = _site.PostBack(html, "page:1")
        Assert.Equal("003000,004000", GridIds(html))
    End Sub

    <Fact>
    Public Sub BreadcrumbsEndAtTheDemoPageNotItsControlNode()
        Dim crumbs As String = Between(_site.Get_("NPOI/_Default.aspx"), "<div class=""breadcrumbs"">", "</div>")
        Assert.Contains("<a href=""/Demos/Default.aspx"">Live Demos</a><img src='/Demos/common/images/navigation/chevron-breadcrumb.png'", crumbs)
        Assert.Contains("<a href=""/Demos/NPOI/_Default.aspx"">Grid</a>", crumbs)
        Assert.EndsWith("<span>Hierarchical Grid</span>", crumbs.TrimEnd())
    End Sub

    <Fact>
    Public Sub MenuIsRenderedFromTheHomeItem()
        ' The menu's text runs to the first closing div after class="menu">.
        Dim menu As String = Between(_site.Get_("NPOI/_Default.aspx"), "class=""menu"">", "</div>")
        Assert.StartsWith("<ul><li><a href=""/Demos/NPOI/_Default.aspx"">Grid</a><ul>", menu.Trim())
        Assert.DoesNotContain("Live Demos", menu)
        Assert.DoesNotContain("<iframe", menu)
    End Sub

    <Fact>
    Public Sub DemoAreaLinksThePagesBeforeAndAfter()
        Dim grid As String = _site.Get_("NPOI/_Default.aspx")
        Assert.Contains("<h1 class=""demo-title"">Hierarchical Grid</h1>", grid)
        Assert.Contains("src=""../common/images/demos/grid-logo.png""", grid)
        ' On the grid page, the previous link points to the start page and the next link has no
        ' href; the start page, below, is the reverse.
        Assert.Contains("class=""demo-previous"" href=""/Demos/Default.aspx""", grid)
        Assert.Contains("class=""demo-next"">", grid)
        Dim start As String = _site.Get_("")
        Assert.Contains("class=""demo-previous"">", start)
        Assert.Contains("class=""demo-next"" href=""/Demos/NPOI/_Default.aspx""", start)
    End Sub

    <Fact>
    Public Sub AboutTextComesFromThePagesFolder()
        Dim grid As String = _site.Get_("NPOI/_Default.aspx")
        Assert.Contains("An employee grid with four levels", grid)
        ' The .* accepts any absolute path in front of the demos source folder.
        Assert.Matches("<div class=""demo-folder"">/.*/002_Demos/src/NPOI/</div>", grid)
        Dim start As String = _site.Get_("")
        Assert.Contains("Live demos of the MimeVex web controls", start)
        Assert.Matches("<div class=""demo-folder"">/.*/002_Demos/src/demos_control-specific/</div>", start)
        Assert.Contains("href=""/Demos/common/css/demos.css""", start)
        Assert.Contains("<div class=""demo-footer"">", start)
    End Sub
End Class
