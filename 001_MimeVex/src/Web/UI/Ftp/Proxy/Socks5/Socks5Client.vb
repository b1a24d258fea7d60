' Opens a TCP connection through a SOCKS 5 proxy and runs the handshake that makes the proxy
' connect onward to a target server, returning the connected TcpClient. Connect runs the steps in
' a fixed order: method negotiation, an optional username/password exchange, then the connect
' request. Each Send method writes one command built by its Socks5 command class. Each Receive
' method reads exactly one reply and parses it with the matching reply class. Every private step
' wraps any failure in a ProxyException, and Connect closes the socket and wraps it once more, so
' callers see one exception type with the cause chained inside.
Imports System.Net.Sockets

Namespace Web.UI.Ftp.Proxy.Socks5
    Friend Class Socks5Client
        Inherits ProxyClientBase

        ''' <summary>
        ''' Used when the caller gives only an address; 1080 is the port SOCKS proxies
        ''' conventionally listen on.
        ''' </summary>
        Private Const defaultProxyPort As Integer = 1080
        ''' <summary>
        ''' Size of the buffer each reply is read into.
        ''' </summary>
        Private Const maximumResponseLength As Integer = 1024

        ' Constructors
        Public Sub New(ByVal proxyAddress As String)
            Me.New(proxyAddress, defaultProxyPort)
        End Sub

        Public Sub New(ByVal proxyAddress As String, ByVal proxyPort As Integer)
            MyBase.New(proxyAddress, proxyPort)
        End Sub

        ' Methods
        Public Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer) As TcpClient
            ' Passing Nothing for the user name, and through the next overload for the password,
            ' makes the negotiation offer no authentication.
            Return Me.Connect(serverAddress, serverPort, Nothing)
        End Function

        Public Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String) As TcpClient
            ' A user name with no password still counts as credentials, so the proxy is offered
            ' username/password authentication.
            Return Connect(serverAddress, serverPort, userName, Nothing)
        End Function

        Public Overrides Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient
            ' Declared outside the Try so the Catch can close a socket that was opened before a
            ' later step failed.
            Dim tcpClient As TcpClient = Nothing
            Try
                ' Connect to the SOCKS 5 proxy server.
                tcpClient = MyBase.Connect(serverAddress, serverPort, userName, password)

                ' Send and receive the method command and reply.  If we are
                ' provided a username perhaps, or a password, we use the
                ' UsernamePassword authentication method.  Otherwise we
                ' tell the server that we do not have any authentication
                ' information.
                SendSocksMethodCommand(tcpClient, userName, password)
                ' Each reply is read before the next request is written, so every fixed-size read
                ' lines up with the reply it expects.
                ReceiveSocksMethodReply(tcpClient)

                ' Send and receive the username and password if provided one.
                If (Not userName Is Nothing) OrElse (Not password Is Nothing) Then
                    ' This uses the same null test as SendSocksMethodCommand, so credentials are
                    ' sent only when username/password was the method offered.
                    SendSocksUsernamePasswordCommand(tcpClient, userName, password)
                    ReceiveSocksUsernamePasswordReply(tcpClient)
                End If

                ' Tell the proxy to connect to the server.
                SendSocksConnectCommand(tcpClient, serverAddress, serverPort)
                ' Receive the command reply.
                ReceiveSocksConnectReply(tcpClient)

                ' The stream is left just past the connect reply, so the caller's first read sees
                ' the target server's own data.
                Return tcpClient

            Catch ex As Exception
                If Not tcpClient Is Nothing Then
                    ' Closing here means a failed handshake never leaves a half-negotiated proxy
                    ' connection open.
                    tcpClient.Close()
                End If
                Dim message As String = "An error occurred connecting to the SOCKS 5 proxy server."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                ' A failure already wrapped by a private step becomes the inner exception here,
                ' giving a two-level chain.
                Throw New ProxyException(message, ex)
            End Try
        End Function

        Private Sub ReceiveSocksConnectReply(ByVal tcpClient As TcpClient)
            Try
                ' 1024 bytes is more than the longest connect reply: a domain name of 255 bytes
                ' gives 4 + 1 + 255 + 2 = 262.
                Dim received(maximumResponseLength - 1) As Byte

                ' A result of 0 means the proxy closed the connection without replying.
                ' The reply is read exactly: four bytes, the bound address as its type gives, and two
                ' bytes of port, so the server's first bytes stay unread.
                Dim stream As NetworkStream = tcpClient.GetStream()
                Dim count As Integer = ReadExactly(stream, received, 0, 4)
                If count = 4 Then
                    Dim addressLength As Integer = 0
                    ' received(3) is the address type byte, and its value decides how many address
                    ' bytes follow.
                    Select Case CType(received(3), AddressType)
                        Case AddressType.IPv4
                            addressLength = 4
                        Case AddressType.IPv6
                            addressLength = 16
                        Case AddressType.DomainName
                            ' For a domain name, the first address byte is its length. With a
                            ' length of 11, count becomes 5, and the next read asks for 13 bytes
                            ' at offset 5, making 18 in all.
                            count += ReadExactly(stream, received, 4, 1)
                            addressLength = received(4)
                    End Select
                    ' Reading at offset count appends the tail after what is already buffered. For
                    ' IPv4 that is 4 + 2 more bytes, 10 in all; for IPv6 it is 16 + 2 more, 22 in
                    ' all. An unrecognised type leaves addressLength at 0, so only the two port
                    ' bytes are read, and Socks5CommandReply then rejects the type.
                    count += ReadExactly(stream, received, count, addressLength + 2)
                End If

                ' Check the response.
                If count <= 0 Then
                    Dim message As String = "No response was received from the proxy server."
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

                ' If desired, output the details.
                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Received:", received, 0, count)
                End If

                ' Parsing uses only the first count bytes, so unused buffer space never reaches
                ' the reply.
                Dim commandReply As New Socks5CommandReply(received, 0, count)

                ' Test the reply code.  Anything other than "succeeded" is normally
                ' considered an error condition.
                If commandReply.ReplyCode <> ReplyCode.Succeeded Then
                    Dim message As String = "The proxy server returned the error code - " & commandReply.ReplyCode.ToString()
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

            Catch ex As Exception
                Dim message As String = "An error occurred receiving the SOCKS 5 connect reply."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                ' Any exception from this Try is wrapped again with a message naming this step,
                ' including the ProxyExceptions thrown above for an empty or failed reply.
                Throw New ProxyException(message, ex)
            End Try
        End Sub

        Private Sub ReceiveSocksMethodReply(ByVal tcpClient As TcpClient)
            Try
                Dim received(maximumResponseLength - 1) As Byte
                ' The method reply is two bytes, the version and the chosen method, so exactly two
                ' are requested.
                Dim count As Integer = ReadExactly(tcpClient.GetStream(), received, 0, 2)

                ' Check the response.
                If count <= 0 Then
                    Dim message As String = "No response was received from the proxy server."
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

                ' If desired, output the details.
                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Received:", received, 0, count)
                End If

                Dim methodReply As New Socks5MethodReply(received, 0, count)
                ' Only the no-acceptable-methods value fails here. Whether credentials follow is
                ' decided in Connect from the arguments, not from the method in this reply.
                If methodReply.MethodType = MethodType.NoAcceptableMethods Then
                    Dim message As String = "The proxy server did not accept the authentication method."
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

            Catch ex As Exception
                Dim message As String = "An error occurred receiving the SOCKS 5 method reply."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                Throw New ProxyException(message, ex)
            End Try
        End Sub

        Private Sub ReceiveSocksUsernamePasswordReply(ByVal tcpClient As TcpClient)
            Try
                Dim received(maximumResponseLength - 1) As Byte
                ' The username/password reply is two bytes, a version and a status, so exactly two
                ' are read.
                Dim count As Integer = ReadExactly(tcpClient.GetStream(), received, 0, 2)
                ' Check the response.
                If count <= 0 Then
                    Dim message As String = "No response was received from the proxy server."
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

                ' If desired, output the details.
                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Received:", received, 0, count)
                End If

                Dim usernamePasswordReply As New Socks5UsernamePasswordReply(received, 0, count)
                ' Any status other than Successful fails the whole connection, and Connect then
                ' closes the socket.
                If usernamePasswordReply.AuthenticationStatus <> AuthenticationStatus.Successful Then
                    Dim message As String = "The proxy server failed to authenticate the user."
                    Proxy.Trace(message)
                    Throw New ProxyException(message)
                End If

            Catch ex As Exception
                Dim message As String = "An error occurred receiving the SOCKS 5 username/password reply."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                Throw New ProxyException(message, ex)
            End Try
        End Sub

        Private Sub SendSocksConnectCommand(ByVal tcpClient As TcpClient, ByVal serverAddress As String, ByVal serverPort As Integer)
            Try
                Dim connectCommand As New Socks5ConnectCommand()
                ' The target is named inside the request itself, while the open TCP connection
                ' goes only to the proxy.
                connectCommand.DestinationAddress = serverAddress
                connectCommand.DestinationPort = serverPort
                Dim bytes() As Byte = connectCommand.ToByteArray()

                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Sending:", bytes)
                End If

                tcpClient.GetStream().Write(bytes, 0, bytes.Length)
                tcpClient.GetStream().Flush()

            Catch ex As Exception
                Dim message As String = "An error occurred sending the SOCKS 5 connect request."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                Throw New ProxyException(message, ex)
            End Try
        End Sub

        Private Sub SendSocksMethodCommand(ByVal tcpClient As TcpClient, ByVal userName As String, ByVal password As String)
            Try
                ' Construct a method command, add methods, and get the command bytes.
                Dim methodCommand As New Socks5MethodCommand

                ' Exactly one method is offered: username/password when either credential is
                ' non-null, otherwise no authentication. The proxy can only accept or refuse it.
                If Not userName Is Nothing OrElse Not password Is Nothing Then
                    methodCommand.AddMethod(MethodType.UsernamePassword)
                Else
                    methodCommand.AddMethod(MethodType.NoAuthenticationRequired)
                End If

                Dim bytes() As Byte = methodCommand.ToByteArray()

                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Sending:", bytes)
                End If

                tcpClient.GetStream().Write(bytes, 0, bytes.Length)
                tcpClient.GetStream().Flush()

            Catch ex As Exception
                Dim message As String = "An error occurred sending the SOCKS 5 method request."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                Throw New ProxyException(message, ex)
            End Try
        End Sub

        Private Sub SendSocksUsernamePasswordCommand(ByVal tcpClient As TcpClient, ByVal userName As String, ByVal password As String)
            Try
                ' Construct a username/password command and get the bytes.
                Dim usernamePasswordCommand As New Socks5UsernamePasswordCommand(userName, password)
                Dim bytes() As Byte = usernamePasswordCommand.ToByteArray()

                If Proxy.TraceEnabled Then
                    Proxy.TraceBytes("Sending:", bytes)
                End If

                tcpClient.GetStream().Write(bytes, 0, bytes.Length)
                tcpClient.GetStream().Flush()

            Catch ex As Exception
                Dim message As String = "An error occurred sending the SOCKS 5 username/password request."

                If Proxy.TraceEnabled Then
                    Proxy.Trace(message)
                    Proxy.Trace(ex.ToString())
                End If

                Throw New ProxyException(message, ex)
            End Try
        End Sub
    End Class
End Namespace
