Imports System.Diagnostics
Imports System.Text
Imports MimeVex.Web.UI.Ftp
Imports MimeVex.Web.UI.Ftp.Proxy

Namespace FtpTests

    ''' <summary>
    ''' Command and data connections through tinyproxy (HTTP CONNECT), danted (SOCKS4 and 4A) and
    ''' microsocks (SOCKS5), with and without credentials, and the proxies' refusals.
    ''' </summary>
    Public Class FtpProxyTests
        Implements IClassFixture(Of FtpServerFixture)

        ''' <summary>
        ''' One pyftpdlib server from the class fixture serves every case, while each case starts
        ''' its own proxy.
        ''' </summary>
        Private ReadOnly server As FtpServerFixture

        ''' <summary>
        ''' xUnit passes in the fixture because the class implements IClassFixture.
        ''' </summary>
        Public Sub New(server As FtpServerFixture)
            Me.server = server
        End Sub

        ''' <summary>
        ''' Each proxy type maps to a different peer process on the given loopback port: tinyproxy
        ''' for HTTP, danted for both SOCKS4 variants, and microsocks for the remaining type,
        ''' SOCKS5.
        ''' </summary>
        Private Shared Function StartProxy(type As ProxyType, withCredentials As Boolean, port As Integer) As Process
            Select Case type
                Case ProxyType.Http
                    Dim conf As String = IO.Path.GetTempFileName()
                    ' Listen and Allow confine tinyproxy to loopback, and a BasicAuth line is
                    ' added only when credentials are wanted, which makes tinyproxy demand them.
                    Dim text As String = "Port " & port & vbLf & "Listen 127.0.0.1" & vbLf & "Allow 127.0.0.1" & vbLf & "Timeout 600" & vbLf
                    If withCredentials Then text &= "BasicAuth " & UserName & " " & Password & vbLf
                    IO.File.WriteAllText(conf, text)
                    Return StartWithConfiguration("/usr/bin/tinyproxy", "-d -c ", conf, port)
                Case ProxyType.Socks4, ProxyType.Socks4A
                    Dim conf As String = IO.Path.GetTempFileName()
                    ' danted is configured with no client or SOCKS authentication method, so
                    ' withCredentials is ignored here, and only connect commands between loopback
                    ' addresses pass.
                    IO.File.WriteAllText(conf, String.Join(vbLf, _
                        "logoutput: stderr", "internal: 127.0.0.1 port = " & port, "external: 127.0.0.1", _
                        "clientmethod: none", "socksmethod: none", "user.privileged: root", "user.unprivileged: nobody", _
                        "client pass { from: 127.0.0.0/8 to: 127.0.0.0/8 }", _
                        "socks pass { from: 127.0.0.0/8 to: 127.0.0.0/8 command: connect }") & vbLf)
                    Return StartWithConfiguration("/usr/sbin/danted", "-f ", conf, port)
                Case Else
                    Dim arguments As String = "-i 127.0.0.1 -p " & port
                    ' microsocks demands a user name and password only when it is started with -u
                    ' and -P.
                    If withCredentials Then arguments &= " -u " & UserName & " -P " & Password
                    Return StartPeer("/usr/bin/microsocks", arguments, port)
            End Select
        End Function

        ''' <summary>
        ''' The peer has read its configuration once it listens, so the file goes then.
        ''' </summary>
        Private Shared Function StartWithConfiguration(fileName As String, switchText As String, conf As String, port As Integer) As Process
            ' The Finally deletes the temporary configuration whether the peer starts or StartPeer
            ' throws.
            Try
                Return StartPeer(fileName, switchText & conf, port)
            Finally
                IO.File.Delete(conf)
            End Try
        End Function

        Private Shared Function ClientThrough(type As ProxyType, port As Integer, userName As String, password As String) As FtpClient
            ' Only the proxy settings are filled in: the client stays unconnected until the
            ' caller's Connect, and the caller disposes it.
            Dim client As New FtpClient()
            client.ProxySettings.ProxyType = type
            client.ProxySettings.ProxyAddress = Host
            client.ProxySettings.ProxyPort = port
            client.ProxySettings.UserName = userName
            client.ProxySettings.Password = password
            Return client
        End Function

        ''' <summary>
        ''' SOCKS4 and 4A run only without credentials, since the danted configuration has no
        ''' authentication.
        ''' </summary>
        <Theory>
        <InlineData(ProxyType.Http, False)>
        <InlineData(ProxyType.Http, True)>
        <InlineData(ProxyType.Socks4, False)>
        <InlineData(ProxyType.Socks4A, False)>
        <InlineData(ProxyType.Socks5, False)>
        <InlineData(ProxyType.Socks5, True)>
        Public Sub SessionAndTransfersPassTheProxy(type As ProxyType, withCredentials As Boolean)
            Dim port As Integer = FreePort()
            Dim proxy As Process = StartProxy(type, withCredentials, port)
            Try
                ' Each case writes its own file on the shared server root, so SOCKS5 with
                ' credentials, for example, gives proxy-Socks5True.txt.
                Dim name As String = "proxy-" & type.ToString() & withCredentials.ToString() & ".txt"
                Using client As FtpClient = ClientThrough(type, port, If(withCredentials, UserName, Nothing), If(withCredentials, Password, Nothing))
                    client.Connect(Host, server.Port, UserName, Password)
                    ' Binary mode brings the bytes back unchanged for the exact comparison.
                    client.RemoteFile.TransferMode = TransferMode.Binary
                    client.RemoteFile.Upload(New IO.MemoryStream(Encoding.ASCII.GetBytes("through")), name)
                    Dim data As New IO.MemoryStream()
                    client.RemoteFile.Download(name, data)
                    Assert.Equal("through", Encoding.ASCII.GetString(data.ToArray()))
                End Using
                ' The server's file on disk must hold the uploaded text, which shows the upload
                ' reached the server and was not only a round trip.
                Assert.Equal("through", IO.File.ReadAllText(server.RemotePath(name)))
            Finally
                ' The proxy process is stopped even when an assertion fails.
                StopPeer(proxy)
            End Try
        End Sub

        ''' <summary>
        ''' In the cases, tinyproxy wants credentials and gets none, microsocks wants credentials
        ''' and gets a wrong password, microsocks without credentials is sent to a port where
        ''' nothing listens, and danted is sent to such a port too.
        ''' </summary>
        <Theory>
        <InlineData(ProxyType.Http, True, Nothing, "407")>
        <InlineData(ProxyType.Socks5, True, "wrong", "authenticate")>
        <InlineData(ProxyType.Socks5, False, Nothing, "ConnectionRefused")>
        <InlineData(ProxyType.Socks4, False, Nothing, "RequestRejected")>
        Public Sub ProxyRefusalsFailTheConnect(type As ProxyType, proxyWantsCredentials As Boolean, password As String, reason As String)
            Dim port As Integer = FreePort()
            Dim proxy As Process = StartProxy(type, proxyWantsCredentials, port)
            Try
                ' A refused connection is asked for on a port where nothing listens.
                Dim target As Integer = If(proxyWantsCredentials, server.Port, FreePort())
                ' A user name goes along only with a password, so the HTTP case sends no proxy
                ' credentials at all.
                Using client As FtpClient = ClientThrough(type, port, If(password Is Nothing, Nothing, UserName), password)
                    Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.Connect(Host, target, UserName, Password))
                    Dim messages As New StringBuilder()
                    ' The reason text may sit on any exception in the InnerException chain, so
                    ' every message is collected before the search.
                    Dim inner As Exception = ex
                    Do While inner IsNot Nothing
                        messages.AppendLine(inner.Message)
                        inner = inner.InnerException
                    Loop
                    Assert.Contains(reason, messages.ToString())
                    ' A refused proxy handshake must leave the client disconnected.
                    Assert.False(client.Connected)
                End Using
            Finally
                StopPeer(proxy)
            End Try
        End Sub

    End Class

End Namespace
