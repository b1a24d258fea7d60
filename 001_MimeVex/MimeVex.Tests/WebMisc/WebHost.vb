Imports System.Text

Namespace WebMisc

    ''' <summary>Runs requests against a site folder in its own application domain.</summary>
    Public Class WebHost
        Inherits HostedApp

        ''' <summary>
        ''' These agent strings are what the browser-file and no-user-agent tests tell apart.
        ''' </summary>
        Public Const Chrome As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.0.0 Safari/537.36"
        Public Const Firefox As String = "Mozilla/5.0 (X11; Linux x86_64; rv:120.0) Gecko/20100101 Firefox/120.0"

        ''' <summary>Hosts a copy of the test site, with the 002_Demos site's App_Browsers/modern.browser or without it.</summary>
        Public Shared Function Start(ByVal withBrowserFile As Boolean) As WebHost
            ' LayOut copies the WebMisc/Site folder plus any named extra folders, so only the
            ' Modern host gets App_Browsers.
            Dim site As String = ControlsSiteFixture.LayOut("WebMisc/Site", If(withBrowserFile, New String() {"App_Browsers"}, New String() {}))
            ' The site copy is hosted in its own application domain, and the returned object is
            ' the proxy for the WebHost created there.
            Return CType(HostedApp.Create(GetType(WebHost), site), WebHost)
        End Function

        Public Function [Get](ByVal page As String, ByVal query As String, ByVal userAgent As String) As HostResponse
            Return Send(page, query, userAgent, Nothing, Nothing)
        End Function

        Public Function Post(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String, ByVal cookie As String) As HostResponse
            Return Send(page, query, userAgent, form, cookie)
        End Function

        ''' <summary>
        ''' Get and Post both land here. A Nothing form means a request with no body; otherwise the
        ''' form string is sent UTF-8 encoded as the body.
        ''' </summary>
        Private Function Send(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String, ByVal cookie As String) As HostResponse
            Return TestWorkerRequest.Run(page, query, If(form Is Nothing, Nothing, Encoding.UTF8.GetBytes(form)), Nothing, userAgent, cookie)
        End Function
    End Class
End Namespace
