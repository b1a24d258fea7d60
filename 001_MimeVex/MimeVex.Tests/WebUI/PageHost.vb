Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Linq

''' <summary>
''' Runs the pages of a site folder in-process (ApplicationHost) and, for a browser, serves them
''' over HTTP on 127.0.0.1. The folder is a copy of WebUI/Site plus the 002_Demos site's client
''' files, with bin/ holding MimeVex.dll and this assembly.
''' </summary>
Public Class PageHost
    Implements IDisposable

    Public ReadOnly SiteDir As String
    Private ReadOnly _host As ControlsPageHost
    Private _listener As HttpListener

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, ".ci/start"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        SiteDir = Path.Combine(Path.GetTempPath(), "mimevex-site-" & Guid.NewGuid().ToString("N"))
        ControlsSiteFixture.CopyTree(Path.Combine(root, "001_MimeVex/MimeVex.Tests/WebUI/Site"), SiteDir)
        Dim demos As String = Path.Combine(root, "002_Demos/src")
        For Each client As String In New String() {"mimevex.grid.js", "styles", "toolbar"}
            Dim source As String = Path.Combine(demos, client)
            If Directory.Exists(source) Then
                ControlsSiteFixture.CopyTree(source, Path.Combine(SiteDir, client))
            ElseIf File.Exists(source) Then
                File.Copy(source, Path.Combine(SiteDir, client))
            End If
        Next
        Dim bin As String = Path.Combine(SiteDir, "bin")
        Directory.CreateDirectory(bin)
        For Each dll As String In New String() {GetType(PageHost).Assembly.Location, GetType(MimeVex.Web.UI.WebControl).Assembly.Location}
            File.Copy(dll, Path.Combine(bin, Path.GetFileName(dll)))
        Next
        _host = CType(HostedApp.Create(GetType(ControlsPageHost), SiteDir), ControlsPageHost)
    End Sub

    ''' <summary>
    ''' Runs one request; returns the status, content type and body.
    ''' </summary>
    Public Function Request(ByVal verb As String, ByVal page As String, ByVal query As String, Optional ByVal body As String = Nothing, Optional ByVal contentType As String = Nothing) As String()
        Dim r As HostResponse = Run(verb, page, query, If(body Is Nothing, Nothing, Encoding.UTF8.GetBytes(body)), contentType)
        Return New String() {CStr(r.Status), If(r.Headers.ContainsKey("Content-Type"), r.Headers("Content-Type"), ""), r.Text}
    End Function

    Private Function Run(ByVal verb As String, ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String) As HostResponse
        Return _host.Run(page, query, body, contentType, "Mozilla/5.0 (X11; Linux x86_64) Gecko/20100101", Nothing, 80, verb)
    End Function

    Public Function [Get](ByVal page As String, Optional ByVal query As String = "") As String
        Return Request("GET", page, query)(2)
    End Function

    ''' <summary>
    ''' Posts a form back: the hidden fields of html plus the given fields.
    ''' </summary>
    Public Function PostBack(ByVal page As String, ByVal html As String, ByVal fields As Specialized.NameValueCollection) As String
        Return Request("POST", page, "", ControlsSiteFixture.FormOf(html, fields), "application/x-www-form-urlencoded")(2)
    End Function

    ''' <summary>
    ''' Serves the site over HTTP on 127.0.0.1:port, for a browser.
    ''' </summary>
    Public Sub Listen(ByVal port As Integer)
        If _listener IsNot Nothing Then Return
        _listener = New HttpListener
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()
        _serving = New Threading.Thread(AddressOf Serve)
        _serving.IsBackground = True
        _serving.Start()
    End Sub

    Private _serving As Threading.Thread

    Private Sub Serve()
        While _listener IsNot Nothing AndAlso _listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.GetContext()
            Catch
                Return
            End Try
            Try
                Dim body As Byte() = Nothing
                If ctx.Request.HasEntityBody Then
                    Using ms As New MemoryStream
                        ctx.Request.InputStream.CopyTo(ms)
                        body = ms.ToArray()
                    End Using
                End If
                Dim r As HostResponse = Run(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath.TrimStart("/"c), ctx.Request.Url.Query.TrimStart("?"c), body, ctx.Request.ContentType)
                ctx.Response.StatusCode = r.Status
                If r.Headers.ContainsKey("Content-Type") Then ctx.Response.ContentType = r.Headers("Content-Type")
                ctx.Response.OutputStream.Write(r.Body, 0, r.Body.Length)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _listener IsNot Nothing Then
            _listener.Close()
            _serving.Join(10000)
            _listener = Nothing
        End If
        HostedApp.Unload(_host)
        Try
            Directory.Delete(SiteDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
