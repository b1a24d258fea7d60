Imports System.Text
Imports System.Web
Imports System.Web.Hosting

Namespace WebMisc

    ''' <summary>One response of the in-process host: status, headers, body and the flushes.</summary>
    <Serializable()> Public Class WebResult
        Public Status As Integer
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As Byte()
        ''' <summary>The body text sent before each flush, in order.</summary>
        Public Chunks As New List(Of String)
        Public ReadOnly Property Text() As String
            Get
                Return Encoding.UTF8.GetString(Body)
            End Get
        End Property
    End Class

    ''' <summary>Runs requests against a site folder in its own application domain.</summary>
    Public Class WebHost
        Inherits HostedApp

        Public Const Chrome As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.0.0 Safari/537.36"
        Public Const Firefox As String = "Mozilla/5.0 (X11; Linux x86_64; rv:120.0) Gecko/20100101 Firefox/120.0"

        ''' <summary>Copies the test site and the test output's assemblies into a new folder and hosts it.</summary>
        Public Shared Function Start(ByVal withBrowserFile As Boolean) As WebHost
            Dim outDir As String = Path.GetDirectoryName(New Uri(GetType(WebHost).Assembly.CodeBase).LocalPath)
            Dim site As String = Path.Combine(Path.GetTempPath(), "mvsite-" & Guid.NewGuid().ToString("N"))
            CopyTree(Path.Combine(outDir, "WebMisc", "Site"), site)
            If Not withBrowserFile Then Directory.Delete(Path.Combine(site, "App_Browsers"), True)
            Directory.CreateDirectory(Path.Combine(site, "bin"))
            For Each f As String In Directory.GetFiles(outDir, "*.dll")
                File.Copy(f, Path.Combine(site, "bin", Path.GetFileName(f)))
            Next
            Return CType(HostedApp.Create(GetType(WebHost), site), WebHost)
        End Function

        Private Shared Sub CopyTree(ByVal src As String, ByVal dst As String)
            Directory.CreateDirectory(dst)
            For Each f As String In Directory.GetFiles(src)
                File.Copy(f, Path.Combine(dst, Path.GetFileName(f)))
            Next
            For Each d As String In Directory.GetDirectories(src)
                CopyTree(d, Path.Combine(dst, Path.GetFileName(d)))
            Next
        End Sub

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        Public Function [Get](ByVal page As String, ByVal query As String, ByVal userAgent As String) As WebResult
            Return Send(page, query, userAgent, Nothing, Nothing)
        End Function

        Public Function Post(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String, ByVal cookie As String) As WebResult
            Return Send(page, query, userAgent, form, cookie)
        End Function

        Private Function Send(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String, ByVal cookie As String) As WebResult
            Dim wr As New TestRequest(page, query, userAgent, form, cookie)
            HttpRuntime.ProcessRequest(wr)
            wr.Done.WaitOne(30000)
            Return wr.Result
        End Function

        Private Class TestRequest
            Inherits SimpleWorkerRequest

            Public ReadOnly Result As New WebResult
            Public ReadOnly Done As New Threading.ManualResetEvent(False)
            Private ReadOnly _body As New MemoryStream
            Private _flushed As Integer
            Private ReadOnly _userAgent As String
            Private ReadOnly _form As Byte()
            Private ReadOnly _cookie As String

            Public Sub New(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String, ByVal cookie As String)
                MyBase.New(page, query, TextWriter.Null)
                _userAgent = userAgent
                _cookie = cookie
                If form IsNot Nothing Then _form = Encoding.UTF8.GetBytes(form)
            End Sub

            Public Overrides Function GetHttpVerbName() As String
                Return If(_form Is Nothing, "GET", "POST")
            End Function

            Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
                Select Case index
                    Case HeaderUserAgent
                        Return _userAgent
                    Case HeaderContentType
                        If _form IsNot Nothing Then Return "application/x-www-form-urlencoded"
                    Case HeaderContentLength
                        If _form IsNot Nothing Then Return _form.Length.ToString()
                    Case HeaderCookie
                        Return _cookie
                    Case HeaderAcceptEncoding
                        Return "gzip"
                End Select
                Return MyBase.GetKnownRequestHeader(index)
            End Function

            Public Overrides Function GetPreloadedEntityBody() As Byte()
                Return _form
            End Function

            Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
                Return True
            End Function

            Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
                Result.Status = statusCode
            End Sub

            Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
                Result.Headers(GetKnownResponseHeaderName(index)) = value
            End Sub

            Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
                Result.Headers(name) = value
            End Sub

            Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
                _body.Write(data, 0, length)
            End Sub

            Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
                Dim all As Byte() = _body.ToArray()
                If all.Length > _flushed Then
                    Result.Chunks.Add(Encoding.UTF8.GetString(all, _flushed, all.Length - _flushed))
                    _flushed = all.Length
                End If
                If finalFlush Then Result.Body = all
            End Sub

            Public Overrides Sub EndOfRequest()
                If Result.Body Is Nothing Then Result.Body = _body.ToArray()
                Done.Set()
            End Sub
        End Class
    End Class
End Namespace
