Imports System.Collections.Specialized
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' One response of the in-process host: status, headers, the body's bytes and the body text
''' sent before each flush, in order.
''' </summary>
<Serializable>
Public Class HostResponse
    Public Status As Integer = 200
    Public Headers As New HeaderList
    Public Body As Byte() = New Byte() {}
    Public Chunks As New List(Of String)

    Public ReadOnly Property Text() As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Body)
        End Get
    End Property
End Class

''' <summary>
''' The response headers as sent, one "Name: value" line each (a name may repeat, as Set-Cookie
''' does); by name, the last value sent.
''' </summary>
<Serializable>
Public Class HeaderList
    Inherits List(Of String)

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As String
        Get
            Dim value As String = Nothing
            For Each h As String In Me
                If h.StartsWith(name & ": ", StringComparison.OrdinalIgnoreCase) Then value = h.Substring(name.Length + 2)
            Next
            Return value
        End Get
    End Property

    Public Function ContainsKey(ByVal name As String) As Boolean
        Return Item(name) IsNot Nothing
    End Function
End Class

''' <summary>
''' A SimpleWorkerRequest that also carries a verb, a body and its content type, a User-Agent and
''' a cookie, and keeps the response's status, headers, bytes and flushes.
''' </summary>
Public Class TestWorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _verb As String
    Private ReadOnly _page As String
    Private ReadOnly _body As Byte()
    Private ReadOnly _contentType As String
    Private ReadOnly _userAgent As String
    Private ReadOnly _cookie As String
    Private ReadOnly _port As Integer
    Private ReadOnly _out As New MemoryStream
    Private _flushed As Integer
    Public ReadOnly Response As New HostResponse
    Public ReadOnly Done As New Threading.ManualResetEvent(False)

    Public Sub New(ByVal verb As String, ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String, ByVal userAgent As String, ByVal cookie As String, ByVal port As Integer)
        MyBase.New(page.TrimStart("/"c), query, TextWriter.Null)
        _verb = verb
        _page = page.TrimStart("/"c)
        _body = body
        _contentType = contentType
        _userAgent = userAgent
        _cookie = cookie
        _port = port
    End Sub

    ''' <summary>
    ''' Runs one request in the calling (hosted) domain; a body makes it a POST, a urlencoded form
    ''' unless contentType says otherwise.
    ''' </summary>
    Public Shared Function Run(ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String, ByVal userAgent As String, ByVal cookie As String, Optional ByVal port As Integer = 80, Optional ByVal verb As String = Nothing) As HostResponse
        If verb Is Nothing Then verb = If(body Is Nothing, "GET", "POST")
        If body IsNot Nothing AndAlso contentType Is Nothing Then contentType = "application/x-www-form-urlencoded"
        Dim wr As New TestWorkerRequest(verb, page, If(query, ""), body, contentType, userAgent, cookie, port)
        HttpRuntime.ProcessRequest(wr)
        wr.Done.WaitOne(120000)
        Return wr.Response
    End Function

    ''' <summary>
    ''' The whole page path is the file (SimpleWorkerRequest alone takes what follows its first
    ''' slash as path info).
    ''' </summary>
    Public Overrides Function GetUriPath() As String
        Return "/" & _page
    End Function

    Public Overrides Function GetFilePath() As String
        Return "/" & _page
    End Function

    Public Overrides Function GetPathInfo() As String
        Return ""
    End Function

    Public Overrides Function GetFilePathTranslated() As String
        Return Path.Combine(GetAppPathTranslated(), _page)
    End Function

    Public Overrides Function GetHttpVerbName() As String
        Return _verb
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _body
    End Function

    Public Overrides Function GetLocalPort() As Integer
        Return _port
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Function GetTotalEntityBodyLength() As Integer
        Return If(_body Is Nothing, 0, _body.Length)
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Select Case index
            Case HeaderContentType
                Return _contentType
            Case HeaderContentLength
                If _body IsNot Nothing Then Return CStr(_body.Length)
            Case HeaderUserAgent
                Return _userAgent
            Case HeaderCookie
                Return _cookie
            Case HeaderAcceptEncoding
                Return "gzip"
        End Select
        Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Response.Status = statusCode
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        Response.Headers.Add(GetKnownResponseHeaderName(index) & ": " & value)
    End Sub

    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        Response.Headers.Add(name & ": " & value)
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        _out.Write(data, 0, length)
    End Sub

    Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
        Dim bytes As Byte() = File.ReadAllBytes(filename)
        _out.Write(bytes, CInt(offset), CInt(If(length < 0, bytes.Length - offset, length)))
    End Sub

    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
        Dim all As Byte() = _out.ToArray()
        If all.Length > _flushed Then
            Response.Chunks.Add(System.Text.Encoding.UTF8.GetString(all, _flushed, all.Length - _flushed))
            _flushed = all.Length
        End If
    End Sub

    Public Overrides Sub EndOfRequest()
        Response.Body = _out.ToArray()
        Done.Set()
    End Sub
End Class

''' <summary>
''' Lives in the hosted application's domain and runs one request there.
''' </summary>
Public Class ControlsPageHost
    Inherits HostedApp

    Public Function Run(ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String, ByVal userAgent As String, ByVal cookie As String, ByVal port As Integer, Optional ByVal verb As String = Nothing) As HostResponse
        Return TestWorkerRequest.Run(page, query, body, contentType, userAgent, cookie, port, verb)
    End Function
End Class

''' <summary>
''' Serves a hosted site over HTTP on 127.0.0.1:port until Dispose, for a browser: run takes the
''' verb, page, query, body and content type of each request.
''' </summary>
Public Class SiteListener
    Implements IDisposable

    Private ReadOnly _listener As New System.Net.HttpListener
    Private ReadOnly _serving As Threading.Thread

    Public Sub New(ByVal port As Integer, ByVal run As Func(Of String, String, String, Byte(), String, HostResponse))
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()
        _serving = New Threading.Thread(Sub()
                                          While True
                                              Dim c As System.Net.HttpListenerContext
                                              Try
                                                  c = _listener.GetContext()
                                              Catch ex As Exception
                                                  Exit While ' closed by Dispose (Mono's Close leaves IsListening True)
                                              End Try
                                              Try
                                                  Dim body As Byte() = Nothing
                                                  If c.Request.HasEntityBody Then
                                                      Using ms As New MemoryStream
                                                          c.Request.InputStream.CopyTo(ms)
                                                          body = ms.ToArray()
                                                      End Using
                                                  End If
                                                  Dim r As HostResponse = run(c.Request.HttpMethod, c.Request.Url.AbsolutePath.TrimStart("/"c), c.Request.Url.Query.TrimStart("?"c), body, c.Request.ContentType)
                                                  c.Response.StatusCode = r.Status
                                                  If r.Headers.ContainsKey("Content-Type") Then c.Response.ContentType = r.Headers("Content-Type")
                                                  c.Response.OutputStream.Write(r.Body, 0, r.Body.Length)
                                              Catch ex As Exception
                                                  c.Response.StatusCode = 500
                                              End Try
                                              c.Response.Close()
                                          End While
                                      End Sub)
        _serving.IsBackground = True
        _serving.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
        _serving.Join(10000)
    End Sub
End Class

''' <summary>
''' Lays out a site for the test pages (ControlsSite, plus the app-side files the 002_Demos site
''' ships and bin/ with this build's DLLs) in a temporary folder and hosts it at "/".
''' </summary>
Public Class ControlsSiteFixture
    Implements IDisposable

    Public Const Chrome As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"
    Public ReadOnly Folder As String
    Private ReadOnly _host As ControlsPageHost
    Public Cookie As String

    Public Sub New()
        Folder = LayOut("WebUI/ControlsSite", "highlight", "images", "JS", "MBThemes.xml", "DisplayImage.aspx")
        _host = CType(HostedApp.Create(GetType(ControlsPageHost), Folder), ControlsPageHost)
    End Sub

    ''' <summary>
    ''' A new temporary folder holding the test site MimeVex.Tests/&lt;site&gt;, the named files and folders
    ''' of the 002_Demos site, and bin/ with this build's DLLs.
    ''' </summary>
    Public Shared Function LayOut(ByVal site As String, ByVal ParamArray demos As String()) As String
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "002_Demos"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim folder As String = SiteHost.NewFolder("site", Path.Combine(root, "001_MimeVex/MimeVex.Tests", site))
        For Each name As String In demos
            Dim source As String = Path.Combine(root, "002_Demos/src", name)
            If Directory.Exists(source) Then
                SiteHost.CopyFolder(source, Path.Combine(folder, name))
            Else
                File.Copy(source, Path.Combine(folder, name))
            End If
        Next
        Return folder
    End Function

    Public Function Request(ByVal page As String, Optional ByVal query As String = "", Optional ByVal body As String = Nothing, Optional ByVal userAgent As String = Chrome, Optional ByVal port As Integer = 80) As HostResponse
        Return _host.Run(page, query, If(body Is Nothing, Nothing, System.Text.Encoding.UTF8.GetBytes(body)), Nothing, userAgent, Cookie, port)
    End Function

    Public Function [Get](ByVal page As String, Optional ByVal query As String = "", Optional ByVal userAgent As String = Chrome) As String
        Return Request(page, query, Nothing, userAgent).Text
    End Function

    ''' <summary>
    ''' Posts the page back as a browser would.
    ''' </summary>
    Public Function PostBack(ByVal page As String, ByVal html As String, ByVal fields As NameValueCollection, Optional ByVal userAgent As String = Chrome) As String
        Return Request(page, "", FormOf(html, fields), userAgent).Text
    End Function

    ''' <summary>
    ''' The urlencoded form a browser posts back: the page's hidden fields, then the given fields.
    ''' </summary>
    Public Shared Function FormOf(ByVal html As String, ByVal fields As NameValueCollection) As String
        Dim form As New NameValueCollection
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each k As String In fields.AllKeys
            form(k) = fields(k)
        Next
        Dim parts As New List(Of String)
        For Each k As String In form.AllKeys
            parts.Add(HttpUtility.UrlEncode(k) & "=" & HttpUtility.UrlEncode(form(k)))
        Next
        Return String.Join("&", parts)
    End Function

    ''' <summary>
    ''' Renders the page here (or takes its html), then opens it from the site folder in headless Chromium with the
    ''' given script run after load; what the script leaves in &lt;pre id="out"&gt; comes back.
    ''' </summary>
    Public Function Browse(ByVal page As String, ByVal script As String, Optional ByVal html As String = Nothing) As String
        html = If(html, [Get](page)).Replace("'/highlight/", "'highlight/")
        Dim file As String = Path.Combine(Folder, Path.GetFileNameWithoutExtension(page) & "-client.html")
        IO.File.WriteAllText(file, html & "<pre id=""out""></pre><script>window.addEventListener('load', function () { setTimeout(function () { var out = document.getElementById('out'); " & script & " }, 0); });</script>")
        Return HttpUtility.HtmlDecode(Regex.Match(HeadlessChromium.DumpDom("file://" & file), "<pre id=""out"">([\s\S]*?)</pre>").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Serves the hosted pages over HTTP on 127.0.0.1:port until Dispose, for client scripts
    ''' that call back to their page.
    ''' </summary>
    Public Sub Serve(ByVal port As Integer)
        _listener = New SiteListener(port, Function(verb, page, query, body, contentType) _host.Run(page, query, body, contentType, Chrome, Cookie, port, verb))
    End Sub

    Private _listener As SiteListener

    Public Sub Dispose() Implements IDisposable.Dispose
        If _listener IsNot Nothing Then _listener.Dispose()
        HostedApp.Unload(_host)
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
