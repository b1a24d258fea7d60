' Turns a proxy type into a proxy client. The ProxySettings overload unpacks type, address and
' port and passes them to the Select Case overload, which builds the matching client or traces and
' throws ProxyException for an unrecognised type.
Namespace Web.UI.Ftp.Proxy
    Friend Class ProxyClientFactory

        ''' <summary>
        ''' Private constructor, so the class is used only through its shared methods.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Shared Function CreateProxyClient(proxySettings As ProxySettings) As IProxyClient

            Return CreateProxyClient( _
                proxySettings.ProxyType, _
                proxySettings.ProxyAddress, _
                proxySettings.ProxyPort)

        End Function

        Public Shared Function CreateProxyClient(proxyType As ProxyType, _
                proxyAddress As String, proxyPort As Integer) As IProxyClient

            Dim errorMessage As String
            Select Case proxyType
                Case ProxyType.Http
                    Return New Http.HttpProxyClient(proxyAddress, proxyPort)
                Case ProxyType.Socks4
                    ' Socks4 and Socks4A share one client class and differ only in the Boolean
                    ' passed, False here and True below.
                    Return New Socks4.Socks4Client(proxyAddress, proxyPort, False)
                Case ProxyType.Socks4A
                    Return New Socks4.Socks4Client(proxyAddress, proxyPort, True)
                Case ProxyType.Socks5
                    Return New Socks5.Socks5Client(proxyAddress, proxyPort)
                Case Else
                    errorMessage = "The proxy type is unknown."
                    Proxy.Trace(errorMessage)
                    Throw New ProxyException(errorMessage)
            End Select

        End Function

    End Class
End Namespace
