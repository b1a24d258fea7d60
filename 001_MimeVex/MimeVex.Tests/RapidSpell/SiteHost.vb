Imports System.Text
Imports System.Web
Imports System.Web.Hosting

Namespace RapidSpell

    ''' <summary>
    ''' Runs the pages of the RapidSpell test site (RapidSpell/Site) in-process: a copy of the site
    ''' with the client files (002_Demos/src/MimeVex_RapidSpell_Web_Common) and the test output's
    ''' assemblies in bin/, hosted by ApplicationHost. Serve puts it behind an HttpListener on
    ''' 127.0.0.1 for a browser.
    ''' </summary>
    Public Class SiteHost
        Inherits HostedApp

        Private Shared _host As SiteHost
        Private Shared _folder As String
        Private Shared ReadOnly lock As New Object

        Public Shared ReadOnly Property Folder() As String
            Get
                Instance()
                Return _folder
            End Get
        End Property

        Public Shared Function Instance() As SiteHost
            SyncLock lock
                If _host Is Nothing Then
                    Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
                    Dim source As String = Path.GetFullPath(Path.Combine(baseDir, "..", "..", "..", "RapidSpell", "Site"))
                    _folder = Path.Combine(Path.GetTempPath(), "rssite" & Guid.NewGuid().ToString("N"))
                    Directory.CreateDirectory(Path.Combine(_folder, "bin"))
                    Directory.CreateDirectory(Path.Combine(_folder, "dict"))
                    For Each f As String In Directory.GetFiles(source)
                        File.Copy(f, Path.Combine(_folder, Path.GetFileName(f)))
                    Next
                    Dim client As String = Path.GetFullPath(Path.Combine(baseDir, "..", "..", "..", "..", "..", "002_Demos", "src", "MimeVex_RapidSpell_Web_Common"))
                    Directory.CreateDirectory(Path.Combine(_folder, "MimeVex_RapidSpell_Web_Common"))
                    For Each f As String In Directory.GetFiles(client)
                        File.Copy(f, Path.Combine(_folder, "MimeVex_RapidSpell_Web_Common", Path.GetFileName(f)))
                    Next
                    For Each f As String In Directory.GetFiles(baseDir, "*.dll")
                        File.Copy(f, Path.Combine(_folder, "bin", Path.GetFileName(f)))
                    Next
                    _host = CType(HostedApp.Create(GetType(SiteHost), _folder), SiteHost)
                End If
            End SyncLock
            Return _host
        End Function

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' The page's answer to a GET (body Nothing) or a POST of body with the content type.
        ''' </summary>
        Public Function Request(ByVal page As String, ByVal query As String, ByVal body As String, ByVal contentType As String, ByVal userAgent As String) As String
            Dim output As New StringWriter
            Dim wr As New Worker(page.TrimStart("/"c), query, output, body, contentType, userAgent)
            HttpRuntime.ProcessRequest(wr)
            Return output.ToString()
        End Function

        Public Shared Function [Get](ByVal page As String, Optional ByVal query As String = "") As String
            Return Instance().Request(page, query, Nothing, Nothing, "Mozilla/5.0 (X11; Linux x86_64; rv:115.0) Gecko/20100101 Firefox/115.0")
        End Function

        Public Shared Function PostForm(ByVal page As String, ByVal ParamArray fields As String()) As String
            Dim b As New StringBuilder
            For i As Integer = 0 To fields.Length - 1 Step 2
                If b.Length > 0 Then b.Append("&")
                b.Append(HttpUtility.UrlEncode(fields(i))).Append("=").Append(HttpUtility.UrlEncode(fields(i + 1)))
            Next
            Return Instance().Request(page, "", b.ToString(), "application/x-www-form-urlencoded", "Mozilla/5.0 (X11; Linux x86_64; rv:115.0) Gecko/20100101 Firefox/115.0")
        End Function

        Private Shared _listener As System.Net.HttpListener

        ''' <summary>
        ''' The base URL (http://127.0.0.1:port/) of the site served to a browser.
        ''' </summary>
        Public Shared Function Serve() As String
            Const port As Integer = 18713
            Instance()
            SyncLock lock
                If _listener Is Nothing Then
                    _listener = New System.Net.HttpListener
                    _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
                    _listener.Start()
                    Dim t As New Threading.Thread(AddressOf Listen)
                    t.IsBackground = True
                    t.Start()
                    HostedApp.AtEnd(Sub()
                                        _listener.Close()
                                        t.Join(10000)
                                    End Sub)
                End If
            End SyncLock
            Return "http://127.0.0.1:" & port & "/"
        End Function

        Private Shared Sub Listen()
            While _listener.IsListening
                Dim ctx As System.Net.HttpListenerContext
                Try
                    ctx = _listener.GetContext()
                Catch ex As Exception
                    Return
                End Try
                Try
                    Dim body As String = Nothing
                    If ctx.Request.HttpMethod = "POST" Then
                        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                            body = r.ReadToEnd()
                        End Using
                    End If
                    Dim page As String = ctx.Request.Url.AbsolutePath
                    ' Static files straight from the folder: the worker request passes on no file.
                    Dim file As String = Path.Combine(_folder, page.TrimStart("/"c))
                    Dim answer As String
                    If Path.GetExtension(page).ToLower() <> ".aspx" AndAlso IO.File.Exists(file) Then
                        answer = IO.File.ReadAllText(file)
                    Else
                        answer = _host.Request(page, ctx.Request.Url.Query.TrimStart("?"c), body, ctx.Request.ContentType, ctx.Request.UserAgent)
                    End If
                    Select Case Path.GetExtension(page).ToLower()
                        Case ".js"
                            ctx.Response.ContentType = "application/javascript"
                        Case ".css"
                            ctx.Response.ContentType = "text/css"
                        Case Else
                            ctx.Response.ContentType = "text/html; charset=utf-8"
                    End Select
                    Dim data As Byte() = Encoding.UTF8.GetBytes(answer)
                    ctx.Response.OutputStream.Write(data, 0, data.Length)
                    ctx.Response.Close()
                Catch ex As Exception
                    ' The browser went away (or the site failed): drop the connection, serve on.
                    ctx.Response.Abort()
                End Try
            End While
        End Sub

        Private Class Worker
            Inherits SimpleWorkerRequest

            Private body As Byte()
            Private contentType As String
            Private userAgent As String

            Public Sub New(ByVal page As String, ByVal query As String, ByVal output As TextWriter, ByVal body As String, ByVal contentType As String, ByVal userAgent As String)
                MyBase.New(page, query, output)
                If body IsNot Nothing Then Me.body = Encoding.UTF8.GetBytes(body)
                Me.contentType = contentType
                Me.userAgent = userAgent
            End Sub

            Public Overrides Function GetHttpVerbName() As String
                Return If(body Is Nothing, "GET", "POST")
            End Function

            Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
                Select Case index
                    Case HttpWorkerRequest.HeaderContentType
                        Return contentType
                    Case HttpWorkerRequest.HeaderContentLength
                        Return If(body Is Nothing, Nothing, body.Length.ToString())
                    Case HttpWorkerRequest.HeaderUserAgent
                        Return userAgent
                End Select
                Return MyBase.GetKnownRequestHeader(index)
            End Function

            Public Overrides Function GetPreloadedEntityBody() As Byte()
                Return body
            End Function

            Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
                Return body IsNot Nothing
            End Function
        End Class
    End Class
End Namespace
