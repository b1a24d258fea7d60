Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports MimeVex.Tests.Upload

''' <summary>
''' The browser script in headless Chromium: GoWebSite's page is served on 127.0.0.1 by an
''' HttpListener that hands each request to the in-process site; a driver script on the page
''' (GoWebTestPage with ?drive=) makes the mouse gestures and writes what it saw into the DOM,
''' which Chromium dumps.
''' </summary>
Public Class GoWebChromiumTests

    ''' <summary>
    ''' NoPost: a hover shows the tooltip and cursor, a drag moves B (and the overview reloads),
    ''' a context click opens the menu whose item calls the server, a click on the overview
    ''' scrolls the view. Each step waits for goAfterLoad and then reads GoState.aspx.
    ''' </summary>
    Public Const NoPostDriver As String =
        "window.onload = function () {" & vbLf &
        " var res = [], waits = {};" & vbLf &
        " function ev(id, type, x, y, o) { var img = document.getElementById(id), r = img.getBoundingClientRect();" & vbLf &
        "  var p = { bubbles: true, cancelable: true, clientX: r.left + x, clientY: r.top + y, button: 0, detail: 1 };" & vbLf &
        "  for (var k in o) p[k] = o[k]; img.dispatchEvent(new MouseEvent(type, p)); }" & vbLf &
        " var orig = goAfterLoad;" & vbLf &
        " goAfterLoad = function (id, loaded) { orig(id, loaded); var w = waits[id]; if (loaded && w) { waits[id] = null; setTimeout(w, 20); } };" & vbLf &
        " function state(next) { var x = new XMLHttpRequest(); x.open('GET', 'GoState.aspx?r=' + Math.random());" & vbLf &
        "  x.onload = function () { res.push(x.responseText.replace(/\n/g, ' # ')); next(); }; x.send(); }" & vbLf &
        " function done() { var p = document.createElement('pre'); p.id = 'result'; p.textContent = res.join('\n'); document.body.appendChild(p); }" & vbLf &
        " ev('view', 'mousemove', 40, 40);" & vbLf &
        " var img = document.getElementById('view'); res.push('hover ' + img.title + ' ' + img.style.cursor);" & vbLf &
        " waits.ov = function () { state(menu); };" & vbLf &
        " ev('view', 'mousedown', 230, 175); ev('view', 'mousemove', 330, 195); ev('view', 'mouseup', 330, 195);" & vbLf &
        " function menu() {" & vbLf &
        "  ev('view', 'mousedown', 40, 40, { button: 2 }); ev('view', 'mouseup', 40, 40, { button: 2 });" & vbLf &
        "  var m = document.querySelector('.goMenu'); res.push('menu ' + (m ? m.textContent : 'none'));" & vbLf &
        "  waits.view = function () { state(overview); };" & vbLf &
        "  m.firstChild.dispatchEvent(new MouseEvent('mousedown', { bubbles: true }));" & vbLf &
        "  res.push('menu after ' + (document.querySelector('.goMenu') ? 'shown' : 'hidden')); }" & vbLf &
        " function overview() { waits.view = function () { state(done); }; ev('ov', 'mousedown', 150, 100); ev('ov', 'mouseup', 150, 100); }" & vbLf &
        "};"

    ''' <summary>
    ''' Postback: a double click on A, then (on the page that comes back) a drag of B; the page's
    ''' log shows the events the page's handlers got.
    ''' </summary>
    Public Const PostBackDriver As String =
        "window.onload = function () {" & vbLf &
        " function ev(id, type, x, y, o) { var img = document.getElementById(id), r = img.getBoundingClientRect();" & vbLf &
        "  var p = { bubbles: true, cancelable: true, clientX: r.left + x, clientY: r.top + y, button: 0, detail: 1 };" & vbLf &
        "  for (var k in o) p[k] = o[k]; img.dispatchEvent(new MouseEvent(type, p)); }" & vbLf &
        " var stage = sessionStorage.getItem('stage') || '0'; sessionStorage.setItem('stage', stage == '0' ? '1' : '2');" & vbLf &
        " if (stage == '0') { ev('view', 'mousedown', 40, 40); ev('view', 'mouseup', 40, 40); ev('view', 'mousedown', 40, 40, { detail: 2 }); ev('view', 'mouseup', 40, 40, { detail: 2 }); }" & vbLf &
        " else if (stage == '1') { ev('view', 'mousedown', 230, 175); ev('view', 'mousemove', 330, 195); ev('view', 'mouseup', 330, 195); }" & vbLf &
        "};"

    ''' <summary>Serves the in-process site on 127.0.0.1:port until stopped.</summary>
    Private Class Bridge
        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _site As New GoWebSite()
        Public ReadOnly Port As Integer
        Private ReadOnly _serving As Thread

        Public Sub New()
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            _listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
            _listener.Start()
            _serving = New Thread(AddressOf Serve)
            _serving.IsBackground = True
            _serving.Start()
        End Sub

        Private Sub Serve()
            While _listener.IsListening
                Dim c As HttpListenerContext
                Try
                    c = _listener.GetContext()
                Catch ex As Exception
                    Return
                End Try
                Try
                    Dim body As Byte() = Nothing
                    If c.Request.HttpMethod = "POST" Then
                        Dim ms As New MemoryStream()
                        c.Request.InputStream.CopyTo(ms)
                        body = ms.ToArray()
                    End If
                    Dim page As String = c.Request.Url.AbsolutePath.TrimStart("/"c)
                    Dim query As String = c.Request.Url.Query.TrimStart("?"c)
                    Dim r As HostResponse = _site.Host().Run(page, query, body, c.Request.ContentType, Nothing, c.Request.Headers("Cookie"), 80, c.Request.HttpMethod)
                    c.Response.StatusCode = If(r.Status = 0, 200, r.Status)
                    For Each h As String In r.Headers
                        Dim i As Integer = h.IndexOf(": ")
                        Dim name As String = h.Substring(0, i), value As String = h.Substring(i + 2)
                        If name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase) Then
                            c.Response.ContentType = value
                        ElseIf name.Equals("Set-Cookie", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("Location", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("Cache-Control", StringComparison.OrdinalIgnoreCase) Then
                            c.Response.Headers.Add(name, value)
                        End If
                    Next
                    c.Response.ContentLength64 = r.Body.Length
                    c.Response.OutputStream.Write(r.Body, 0, r.Body.Length)
                    c.Response.Close()
                Catch ex As Exception
                    Try
                        c.Response.StatusCode = 500
                        c.Response.Close()
                    Catch
                    End Try
                End Try
            End While
        End Sub

        Public Sub [Stop]()
            _listener.Close()
            _serving.Join(10000)
        End Sub
    End Class

    Private Shared Function Pre(ByVal dom As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(dom, "<pre id=""" & id & """>([^<]*)</pre>")
        Assert.True(m.Success, dom)
        Return System.Web.HttpUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    <Fact>
    Public Sub TheBrowserScriptSendsGesturesAndShowsTheViewData()
        Dim b As New Bridge()
        Try
            Dim res As String() = Pre(HeadlessChromium.DumpDom("http://127.0.0.1:" & b.Port & "/GoPage.aspx?nopost=1&drive=nopost", 20000), "result").Split(ControlChars.Lf)
            Assert.Equal("hover tip A pointer", res(0))
            ' The drag moved B in the session's view (objects A and B: A at 20,20, B at 300,170).
            Assert.Contains("|20,20|300,170 #", res(1))
            Assert.Equal("menu Hit", res(2))
            Assert.Equal("menu after hidden", res(3))
            Assert.Contains("hit;", res(4))
            ' The overview click scrolled the observed view.
            Assert.Contains("__GoPage_aspx_view|GoView|2|1|930,580|", res(5))

            Dim dom As String = HeadlessChromium.DumpDom("http://127.0.0.1:" & b.Port & "/GoPage.aspx?drive=post", 20000)
            Assert.Equal("started;double HandRectangle;moved;", Pre(dom, "log"))
        Finally
            b.Stop()
        End Try
    End Sub

End Class
