Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Test helper: the test site folder (TipsDayPilot/Site) copied with the test's assemblies into
''' a temporary folder and run in-process through ApplicationHost. One host serves a whole test
''' class, because view state and WebResource.axd URLs decode only in the host that made them.
''' </summary>
Public Class TipSite
    Public Const UserAgent As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"

    Private Shared _host As SiteHost

    Public Shared Function Host() As SiteHost
        If _host Is Nothing Then
            Dim dir As String = SiteHost.NewFolder("tips-site", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TipsDayPilot", "Site"))
            _host = CType(HostedApp.Create(GetType(SiteHost), dir), SiteHost)
        End If
        Return _host
    End Function

    ''' <summary>
    ''' The page's hidden fields (view state...) plus the given fields, as a form body.
    ''' </summary>
    Public Shared Function PostBody(ByVal html As String, ByVal ParamArray fields As String()) As String
        Dim all As List(Of String) = SiteHost.HiddenFields(html)
        all.AddRange(fields)
        Return SiteHost.FormBody(all.ToArray())
    End Function

    ''' <summary>
    ''' Loads the HTML in headless Chromium and returns the document after its scripts (and the
    ''' timers within two seconds) have run.
    ''' </summary>
    Public Shared Function RunInChromium(ByVal html As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "mimevex-tips-" & Guid.NewGuid().ToString("N") & ".html")
        System.IO.File.WriteAllText(file, html)
        Return HeadlessChromium.DumpDom("file://" & file, 2000)
    End Function

    ''' <summary>
    ''' The text of the element with the given id in a dumped document.
    ''' </summary>
    Public Shared Function Result(ByVal dom As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(dom, "<div id=""" & id & """>(.*?)</div>", RegexOptions.Singleline)
        Return HttpUtility.HtmlDecode(m.Groups(1).Value)
    End Function
End Class
