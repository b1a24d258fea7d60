Imports System.Text
Imports System.Web

Namespace RapidSpell

    ''' <summary>
    ''' Runs the pages of the RapidSpell test site (RapidSpell/Site) in-process: a copy of the site
    ''' with the client files (002_Demos/src/MimeVex_RapidSpell_Web_Common) and the test output's
    ''' assemblies in bin/, hosted by ApplicationHost. Serve puts it behind an HttpListener on
    ''' 127.0.0.1 for a browser.
    ''' </summary>
    Public Class SiteHost
        ''' <summary>
        ''' Built once by Instance and kept for the process. Request, Folder and Serve all go
        ''' through this one host.
        ''' </summary>
        Private Shared _host As Tests.SiteHost
        ''' <summary>
        ''' Path of the site copy that the host runs from. Instance sets it together with _host, and
        ''' Listen reads static files from it.
        ''' </summary>
        Private Shared _folder As String
        ''' <summary>
        ''' Guards the one-time build in Instance and the one-time listener start in Serve.
        ''' </summary>
        Private Shared ReadOnly lock As New Object

        Public Shared ReadOnly Property Folder() As String
            Get
                ' Builds the host first, so the folder exists and holds the site copy before its
                ' path is handed out.
                Instance()
                Return _folder
            End Get
        End Property

        ''' <summary>
        ''' On the first call, copies the site from three levels above the base directory into a new
        ''' folder. It adds an empty dict folder and the client files from five levels up, and only
        ''' then creates the hosted app over that folder. Later calls return the same host.
        ''' </summary>
        Private Shared Function Instance() As Tests.SiteHost
            SyncLock lock
                If _host Is Nothing Then
                    Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
                    _folder = Tests.SiteHost.NewFolder("rapidspell-site", Path.GetFullPath(Path.Combine(baseDir, "..", "..", "..", "RapidSpell", "Site")))
                    Directory.CreateDirectory(Path.Combine(_folder, "dict"))
                    Tests.SiteHost.CopyFolder(Path.GetFullPath(Path.Combine(baseDir, "..", "..", "..", "..", "..", "002_Demos", "src", "MimeVex_RapidSpell_Web_Common")), Path.Combine(_folder, "MimeVex_RapidSpell_Web_Common"))
                    _host = CType(HostedApp.Create(GetType(Tests.SiteHost), _folder), Tests.SiteHost)
                End If
            End SyncLock
            Return _host
        End Function

        ''' <summary>
        ''' The page's answer to a GET (body Nothing) or a POST of body with the content type.
        ''' </summary>
        Public Shared Function Request(ByVal page As String, ByVal query As String, ByVal body As String, ByVal contentType As String, ByVal userAgent As String) As String
            ' Answer returns an array whose element 2 is the body bytes, decoded here as UTF-8;
            ' the other elements, such as the status, are not checked. The leading slash is
            ' trimmed, so "/a.aspx" from Listen and "a.aspx" from a test reach the same page.
            Return Encoding.UTF8.GetString(CType(Instance().Answer(page.TrimStart("/"c), query, body, contentType, userAgent)(2), Byte()))
        End Function

        Public Shared Function [Get](ByVal page As String, Optional ByVal query As String = "") As String
            ' A Nothing body and content type make this a GET. It sends the same fixed Firefox
            ' user agent as PostForm.
            Return Request(page, query, Nothing, Nothing, "Mozilla/5.0 (X11; Linux x86_64; rv:115.0) Gecko/20100101 Firefox/115.0")
        End Function

        Public Shared Function PostForm(ByVal page As String, ByVal ParamArray fields As String()) As String
            ' The fields are encoded by FormBody and posted with the form content type.
            Return Request(page, "", Tests.SiteHost.FormBody(fields), "application/x-www-form-urlencoded", "Mozilla/5.0 (X11; Linux x86_64; rv:115.0) Gecko/20100101 Firefox/115.0")
        End Function

        ''' <summary>
        ''' Created at most once, by Serve. Listen's loop runs for as long as it listens.
        ''' </summary>
        Private Shared _listener As System.Net.HttpListener

        ''' <summary>
        ''' The base URL (http://127.0.0.1:port/) of the site served to a browser.
        ''' </summary>
        Public Shared Function Serve() As String
            ' A fixed port, so every call returns the same base URL.
            Const port As Integer = 18713
            ' The host and _folder are built before the listener starts, so Listen can serve from
            ' the folder on its first request.
            Instance()
            SyncLock lock
                If _listener Is Nothing Then
                    _listener = New System.Net.HttpListener
                    _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
                    _listener.Start()
                    Dim t As New Threading.Thread(AddressOf Listen)
                    ' A background thread does not keep the process alive if the end-of-run
                    ' cleanup never runs.
                    t.IsBackground = True
                    t.Start()
                    ' At the end of the run, closing the listener makes the blocked GetContext
                    ' throw, which ends Listen. The join waits at most 10 seconds.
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
                    ' Blocks until a request arrives. It throws once the listener is closed, and
                    ' returning then ends the thread.
                    ctx = _listener.GetContext()
                Catch ex As Exception
                    Return
                End Try
                Try
                    Dim body As String = Nothing
                    ' Only a POST body is read. Any other method passes Nothing, which Request
                    ' treats as a GET.
                    If ctx.Request.HttpMethod = "POST" Then
                        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                            body = r.ReadToEnd()
                        End Using
                    End If
                    Dim page As String = ctx.Request.Url.AbsolutePath
                    ' Static files straight from the folder: the worker request passes on no file.
                    Dim file As String = Path.Combine(_folder, page.TrimStart("/"c))
                    Dim answer As String
                    ' An existing non-.aspx file is sent as read from the copy. An .aspx page or a
                    ' missing file goes to the host, e.g. /a.aspx?x=1 becomes page /a.aspx with
                    ' query x=1.
                    If Path.GetExtension(page).ToLower() <> ".aspx" AndAlso IO.File.Exists(file) Then
                        answer = IO.File.ReadAllText(file)
                    Else
                        answer = Request(page, ctx.Request.Url.Query.TrimStart("?"c), body, ctx.Request.ContentType, ctx.Request.UserAgent)
                    End If
                    ' The type follows the extension only: .js and .css get their own types, and
                    ' everything else, .aspx answers included, is sent as UTF-8 HTML.
                    Select Case Path.GetExtension(page).ToLower()
                        Case ".js"
                            ctx.Response.ContentType = "application/javascript"
                        Case ".css"
                            ctx.Response.ContentType = "text/css"
                        Case Else
                            ctx.Response.ContentType = "text/html; charset=utf-8"
                    End Select
                    ' Re-encoded as UTF-8 to match the charset just set.
                    Dim data As Byte() = Encoding.UTF8.GetBytes(answer)
                    ctx.Response.OutputStream.Write(data, 0, data.Length)
                    ctx.Response.Close()
                Catch ex As Exception
                    ' The browser went away (or the site failed): drop the connection, serve on.
                    ctx.Response.Abort()
                End Try
            End While
        End Sub
    End Class
End Namespace
