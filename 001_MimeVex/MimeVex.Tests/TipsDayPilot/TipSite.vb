Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Test helper: the test site folder (TipsDayPilot/Site) copied with the test's assemblies into
''' a temporary folder and run in-process through ApplicationHost. One host serves a whole test
''' class, because view state and WebResource.axd URLs decode only in the host that made them.
''' </summary>
Public Class TipSite
    Public Const UserAgent As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"

    Private Shared _host As TipSiteHost

    Public Shared Function Host() As TipSiteHost
        If _host Is Nothing Then
            Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim dir As String = Path.Combine(Path.GetTempPath(), "mimevex-tips-site-" & Guid.NewGuid().ToString("N"))
            CopyFolder(Path.Combine(baseDir, "TipsDayPilot", "Site"), dir)
            Directory.CreateDirectory(Path.Combine(dir, "bin"))
            For Each f As String In Directory.GetFiles(baseDir, "*.dll")
                File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)))
            Next
            _host = CType(HostedApp.Create(GetType(TipSiteHost), dir), TipSiteHost)
        End If
        Return _host
    End Function

    Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' The page's hidden fields (view state...) plus the given fields, as a form body.
    ''' </summary>
    Public Shared Function PostBody(ByVal html As String, ByVal ParamArray fields As String()) As String
        Dim sb As New StringBuilder()
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""[^""]*"" value=""([^""]*)""")
            sb.Append(m.Groups(1).Value).Append("=").Append(HttpUtility.UrlEncode(HttpUtility.HtmlDecode(m.Groups(2).Value))).Append("&")
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            sb.Append(HttpUtility.UrlEncode(fields(i))).Append("=").Append(HttpUtility.UrlEncode(fields(i + 1))).Append("&")
        Next
        Return sb.ToString().TrimEnd("&"c)
    End Function

    ''' <summary>
    ''' Loads the HTML in headless Chromium and returns the document after its scripts (and the
    ''' timers within two seconds) have run.
    ''' </summary>
    Public Shared Function RunInChromium(ByVal html As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "mimevex-tips-" & Guid.NewGuid().ToString("N") & ".html")
        System.IO.File.WriteAllText(file, html)
        Dim psi As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --virtual-time-budget=2000 --dump-dom file://" & file)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            p.BeginErrorReadLine()
            Dim dom As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit(60000)
            Return dom
        End Using
    End Function

    ''' <summary>
    ''' The text of the element with the given id in a dumped document.
    ''' </summary>
    Public Shared Function Result(ByVal dom As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(dom, "<div id=""" & id & """>(.*?)</div>", RegexOptions.Singleline)
        Return HttpUtility.HtmlDecode(m.Groups(1).Value)
    End Function
End Class

Public Class TipSiteHost
    Inherits HostedApp

    ''' <summary>
    ''' Runs one request (a POST when body is not Nothing) and returns status and body text.
    ''' </summary>
    Public Function Request(ByVal page As String, ByVal query As String, ByVal body As String) As Object()
        Dim wr As New TipRequest(page, query, body)
        HttpRuntime.ProcessRequest(wr)
        wr.Finished.WaitOne(120000)
        Return New Object() {wr.Status, Encoding.UTF8.GetString(wr.Output.ToArray()), wr.ContentType}
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

Public Class TipRequest
    Inherits SimpleWorkerRequest

    Public Status As Integer
    Public ContentType As String
    Public Output As New MemoryStream()
    Public Finished As New ManualResetEvent(False)
    Private _body As Byte()

    Public Sub New(ByVal page As String, ByVal query As String, ByVal body As String)
        MyBase.New(page, query, New StringWriter())
        If body IsNot Nothing Then
            _body = Encoding.ASCII.GetBytes(body)
        End If
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return If(_body Is Nothing, "GET", "POST")
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Select Case index
            Case HeaderUserAgent
                Return TipSite.UserAgent
            Case HeaderContentType
                If _body IsNot Nothing Then Return "application/x-www-form-urlencoded"
            Case HeaderContentLength
                If _body IsNot Nothing Then Return _body.Length.ToString()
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
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        If index = HeaderContentType Then ContentType = value
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        Output.Write(data, 0, length)
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As IntPtr, ByVal length As Integer)
        Dim buf As Byte() = New Byte(length - 1) {}
        Marshal.Copy(data, buf, 0, length)
        Output.Write(buf, 0, length)
    End Sub

    Public Overrides Sub EndOfRequest()
        Finished.Set()
    End Sub
End Class
