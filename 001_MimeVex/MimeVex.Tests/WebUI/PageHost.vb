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
    Private ReadOnly _host As PageHostProxy
    Private _listener As HttpListener

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, ".ci/start"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        SiteDir = Path.Combine(Path.GetTempPath(), "mimevex-site-" & Guid.NewGuid().ToString("N"))
        CopyTree(Path.Combine(root, "001_MimeVex/MimeVex.Tests/WebUI/Site"), SiteDir)
        Dim demos As String = Path.Combine(root, "002_Demos/src")
        For Each client As String In New String() {"mimevex.grid.js", "styles", "toolbar"}
            Dim source As String = Path.Combine(demos, client)
            If Directory.Exists(source) Then
                CopyTree(source, Path.Combine(SiteDir, client))
            ElseIf File.Exists(source) Then
                File.Copy(source, Path.Combine(SiteDir, client))
            End If
        Next
        Dim bin As String = Path.Combine(SiteDir, "bin")
        Directory.CreateDirectory(bin)
        For Each dll As String In New String() {GetType(PageHost).Assembly.Location, GetType(MimeVex.Web.UI.WebControl).Assembly.Location}
            File.Copy(dll, Path.Combine(bin, Path.GetFileName(dll)))
        Next
        _host = CType(HostedApp.Create(GetType(PageHostProxy), SiteDir), PageHostProxy)
    End Sub

    Private Shared Sub CopyTree(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Runs one request; returns the status, content type and body.
    ''' </summary>
    Public Function Request(ByVal verb As String, ByVal page As String, ByVal query As String, Optional ByVal body As String = Nothing, Optional ByVal contentType As String = Nothing) As String()
        Dim bytes As Byte() = If(body Is Nothing, Nothing, Encoding.UTF8.GetBytes(body))
        Dim r As Object() = _host.Process(verb, page, If(query, ""), bytes, contentType)
        Return New String() {CStr(r(0)), CStr(r(1)), Encoding.UTF8.GetString(CType(r(2), Byte()))}
    End Function

    Public Function [Get](ByVal page As String, Optional ByVal query As String = "") As String
        Return Request("GET", page, query)(2)
    End Function

    ''' <summary>
    ''' Posts a form back: the hidden fields of html plus the given fields.
    ''' </summary>
    Public Function PostBack(ByVal page As String, ByVal html As String, ByVal fields As Specialized.NameValueCollection) As String
        Dim form As New Specialized.NameValueCollection
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each key As String In fields.AllKeys
            form(key) = fields(key)
        Next
        Dim body As New StringBuilder
        For Each key As String In form.AllKeys
            If body.Length > 0 Then body.Append("&")
            body.Append(HttpUtility.UrlEncode(key) & "=" & HttpUtility.UrlEncode(form(key)))
        Next
        Return Request("POST", page, "", body.ToString(), "application/x-www-form-urlencoded")(2)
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
                Dim r As Object() = _host.Process(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath.TrimStart("/"c), ctx.Request.Url.Query.TrimStart("?"c), body, ctx.Request.ContentType)
                ctx.Response.StatusCode = CInt(r(0))
                If CStr(r(1)) <> "" Then ctx.Response.ContentType = CStr(r(1))
                Dim data As Byte() = CType(r(2), Byte())
                ctx.Response.OutputStream.Write(data, 0, data.Length)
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

''' <summary>
''' Lives in the site's AppDomain and runs requests there.
''' </summary>
Public Class PageHostProxy
    Inherits HostedApp

    Public Function Process(ByVal verb As String, ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String) As Object()
        Using output As New MemoryStream
            Dim writer As New StreamWriter(output, New UTF8Encoding(False))
            Dim wr As New PageWorkerRequest(verb, page, query, body, contentType, writer)
            HttpRuntime.ProcessRequest(wr)
            wr.Done.WaitOne(60000)
            writer.Flush()
            Return New Object() {wr.Status, wr.ResponseContentType, output.ToArray()}
        End Using
    End Function
End Class

''' <summary>
''' A SimpleWorkerRequest that also carries a verb, a body and its content type, and records the
''' status and content type of the response.
''' </summary>
Public Class PageWorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _verb As String
    Private ReadOnly _page As String
    Private ReadOnly _body As Byte()
    Private ReadOnly _contentType As String
    Private ReadOnly _output As StreamWriter
    Public Status As Integer = 200
    Public ResponseContentType As String = ""
    Public ReadOnly Done As New Threading.ManualResetEvent(False)

    Public Sub New(ByVal verb As String, ByVal page As String, ByVal query As String, ByVal body As Byte(), ByVal contentType As String, ByVal output As StreamWriter)
        MyBase.New(page, query, output)
        _verb = verb
        _page = page
        _body = body
        _contentType = contentType
        _output = output
    End Sub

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

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Select Case index
            Case HeaderContentType
                Return _contentType
            Case HeaderContentLength
                Return If(_body Is Nothing, Nothing, CStr(_body.Length))
            Case HeaderUserAgent
                Return "Mozilla/5.0 (X11; Linux x86_64) Gecko/20100101"
        End Select
        Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _body
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Function GetTotalEntityBodyLength() As Integer
        Return If(_body Is Nothing, 0, _body.Length)
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Status = statusCode
        MyBase.SendStatus(statusCode, statusDescription)
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        If index = HeaderContentType Then ResponseContentType = value
        MyBase.SendKnownResponseHeader(index, value)
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        _output.Flush()
        _output.BaseStream.Write(data, 0, length)
    End Sub

    Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
        Dim data As Byte() = File.ReadAllBytes(filename)
        If length < 0 Then length = data.Length - offset
        SendResponseFromMemory(data.Skip(CInt(offset)).Take(CInt(length)).ToArray(), CInt(length))
    End Sub

    Public Overrides Sub EndOfRequest()
        MyBase.EndOfRequest()
        Done.Set()
    End Sub
End Class
