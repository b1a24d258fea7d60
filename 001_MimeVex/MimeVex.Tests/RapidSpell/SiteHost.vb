Imports System.Text
Imports System.Web
Imports System.Web.Hosting

Namespace RapidSpell

    ''' <summary>
    ''' Runs the pages of the RapidSpell test site (RapidSpell/Site) in-process: a copy of the site
    ''' with the test output's assemblies in bin/, hosted by ApplicationHost.
    ''' </summary>
    Public Class SiteHost
        Inherits MarshalByRefObject

        Private Shared _host As SiteHost
        Private Shared _folder As String

        Public Shared ReadOnly Property Folder() As String
            Get
                Instance()
                Return _folder
            End Get
        End Property

        Public Shared Function Instance() As SiteHost
            If _host Is Nothing Then
                Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
                Dim source As String = Path.GetFullPath(Path.Combine(baseDir, "..", "..", "..", "RapidSpell", "Site"))
                _folder = Path.Combine(Path.GetTempPath(), "rssite" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(Path.Combine(_folder, "bin"))
                Directory.CreateDirectory(Path.Combine(_folder, "dict"))
                For Each f As String In Directory.GetFiles(source)
                    File.Copy(f, Path.Combine(_folder, Path.GetFileName(f)))
                Next
                For Each f As String In Directory.GetFiles(baseDir, "*.dll")
                    File.Copy(f, Path.Combine(_folder, "bin", Path.GetFileName(f)))
                Next
                _host = CType(ApplicationHost.CreateApplicationHost(GetType(SiteHost), "/", _folder), SiteHost)
            End If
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
