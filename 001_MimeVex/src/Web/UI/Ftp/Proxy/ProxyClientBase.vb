Imports System.Net.Sockets

Namespace Web.UI.Ftp.Proxy
Friend MustInherit Class ProxyClientBase
    Implements IProxyClient

#Region "Private Constants"

    ''' <summary>
    ''' Both defaults are in milliseconds, as TcpClient expects, so 60000 is one minute; the
    ''' matching properties can change them per instance.
    ''' </summary>
    Private Const defaultReceiveTimeout As Integer = 60000
    Private Const defaultSendTimeout As Integer = 60000

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Endpoint of the proxy itself; Connect always dials this address and port, not the server
    ''' address it is given.
    ''' </summary>
    Private proxyAddress As String
    Private proxyPort As Integer
    Private _sendTimeout As Integer = defaultSendTimeout
    Private _receiveTimeout As Integer = defaultReceiveTimeout

#End Region

#Region "Private ProxyClientBase"

    Private Delegate Function ConnectCallback(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient

#End Region

#Region "Internal ProxyClientBase"

    ''' <summary>
    ''' Derived clients supply the proxy endpoint here; the timeouts start at their defaults until
    ''' the properties change them.
    ''' </summary>
    Protected Sub New(ByVal proxyAddress As String, ByVal proxyPort As Integer)
        Me.proxyAddress = proxyAddress
        Me.proxyPort = proxyPort
    End Sub

#End Region

#Region "Public ProxyClientBase"

    ''' <summary>
    ''' Opens a TCP connection to the proxy only. serverAddress and serverPort appear just in the
    ''' trace output, and userName and password are not used by this base version.
    ''' </summary>
    Public Overridable Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient Implements IProxyClient.Connect
        Dim client As TcpClient = Nothing
        Try
            If Proxy.TraceEnabled Then
                Proxy.Trace("Connecting to: " & serverAddress & ":" & serverPort)
                Proxy.Trace("Send timeout: " & _sendTimeout)
                Proxy.Trace("Receive timeout: " & _receiveTimeout)
            End If
            client = New TcpClient
            ' Timeouts are copied onto the new client, so later property changes affect only
            ' connections made afterwards.
            client.SendTimeout = _sendTimeout
            client.ReceiveTimeout = _receiveTimeout
            ' Linger seconds come from integer division of the send timeout: 60000 ms gives 60
            ' seconds, while any value under 1000 gives 0.
            client.LingerState = New LingerOption(True, _sendTimeout \ 1000)
            ' Disables Nagle batching so small handshake writes go out at once.
            client.NoDelay = True
            client.Connect(Proxy.ResolveAddress(proxyAddress, proxyPort))
        Catch e As Exception
            ' The client is Nothing only if the constructor itself failed; otherwise it is closed
            ' so a failed connect leaves no open socket.
            If client IsNot Nothing Then
                client.Close()
            End If
            Dim errorMessage As String = "An error occurred connecting to the proxy server."
            ' Any failure, including tracing or address resolution, surfaces as ProxyException
            ' with the original as the inner exception.
            Throw New ProxyException(errorMessage, e)
        End Try
        Return client
    End Function

    ''' <summary>
    ''' Reads exactly count bytes unless the proxy closes the connection first, so no byte
    ''' that follows a proxy reply is consumed. Returns the number of bytes read.
    ''' </summary>
    Protected Shared Function ReadExactly(ByVal stream As System.IO.Stream, ByVal buffer As Byte(), ByVal index As Integer, ByVal count As Integer) As Integer
        Dim total As Integer = 0
        Do While total < count
            ' Each read lands after the bytes already taken; with count 8 and reads of 3 then 5,
            ' the buffer fills index to index+7 in two passes.
            Dim bytesRead As Integer = stream.Read(buffer, index + total, count - total)
            ' A zero return means end of stream, so the result can be less than count and callers
            ' must check it.
            If bytesRead <= 0 Then Exit Do
            total += bytesRead
        Loop
        Return total
    End Function

#End Region

#Region "Public ProxyClientBase Properties"

    Public Property ReceiveTimeout() As Integer Implements IProxyClient.ReceiveTimeout
        Get
            Return _receiveTimeout
        End Get
        Set(ByVal value As Integer)
            _receiveTimeout = value
        End Set
    End Property

    Public Property SendTimeout() As Integer Implements IProxyClient.SendTimeout
        Get
            Return _sendTimeout
        End Get
        Set(ByVal value As Integer)
            _sendTimeout = value
        End Set
    End Property

#End Region

End Class
End Namespace
