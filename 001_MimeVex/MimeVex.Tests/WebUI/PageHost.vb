Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Linq

''' <summary>
''' Runs the pages of a site folder in-process (ApplicationHost) and, for a browser, serves them
''' over HTTP on 127.0.0.1. The folder is a copy of WebUI/Site plus the 002_Demos site's client
''' files, with bin/ holding this build's DLLs.
''' </summary>
Public Class PageHost
    Implements IDisposable

    Public ReadOnly SiteDir As String
    Private ReadOnly _host As ControlsPageHost
    Private _listener As SiteListener

    Public Sub New()
        SiteDir = ControlsSiteFixture.LayOut("WebUI/Site", "mimevex.grid.js", "styles", "toolbar")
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
        If _listener Is Nothing Then _listener = New SiteListener(port, AddressOf Run)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _listener IsNot Nothing Then _listener.Dispose()
        HostedApp.Unload(_host)
        Try
            Directory.Delete(SiteDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
