Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates

Namespace Mail.Encryption.Security.Ssl
    ''' <summary>
    ''' Socket that runs TLS over itself once Protocol is not None; the TLS work is done by the
    ''' framework's SslStream.
    ''' </summary>
    Public Class SecureSocket
        Inherits Socket

        ''' <summary>
        ''' Read by Connect and by validate during the handshake; ChangeSecurityProtocol replaces
        ''' it.
        ''' </summary>
        Private options_ As SecurityOptions
        ''' <summary>
        ''' Nothing while the socket is plain text; once set, Send and Receive go through it instead
        ''' of the base socket, and Close disposes it.
        ''' </summary>
        Private ssl_ As SslStream = Nothing
        Private commonName_ As String = Nothing

        Public Sub New(ByVal family As AddressFamily, ByVal type As SocketType, ByVal protocol As ProtocolType, ByVal options As SecurityOptions)
            MyBase.New(family, type, protocol)
            options_ = options
        End Sub

        ''' <summary>
        ''' Host name sent in the handshake and checked against the certificate.
        ''' </summary>
        Public Property CommonName() As String
            Get
                Return commonName_
            End Get
            Set(ByVal value As String)
                commonName_ = value
            End Set
        End Property

        Public Shadows Sub Connect(ByVal remote As EndPoint)
            MyBase.Connect(remote)
            ' The IP text is used only when no name was set, so the certificate is then checked
            ' against the address literal; endpoints other than IPEndPoint leave the name Nothing.
            If commonName_ Is Nothing AndAlso TypeOf remote Is IPEndPoint Then
                commonName_ = DirectCast(remote, IPEndPoint).Address.ToString()
            End If
            ' With Protocol None the connection stays plain until ChangeSecurityProtocol is
            ' called.
            If options_.Protocol <> SecureProtocol.None Then handshake()
        End Sub

        ''' <summary>
        ''' Switches the connected socket from plain text to TLS (STARTTLS).
        ''' </summary>
        Public Sub ChangeSecurityProtocol(ByVal options As SecurityOptions)
            options_ = options
            ' The ssl_ test stops a second call from starting another handshake over an already
            ' encrypted stream; this must follow Connect, because NetworkStream rejects an
            ' unconnected socket.
            If options_.Protocol <> SecureProtocol.None AndAlso ssl_ Is Nothing Then handshake()
        End Sub

        Private Sub handshake()
            ' ownsSocket False leaves closing the socket to Close, while leaveInnerStreamOpen
            ' False lets disposing the SslStream also dispose the NetworkStream.
            ssl_ = New SslStream(New NetworkStream(Me, False), False, AddressOf validate)
            ' Blocks until the TLS 1.2 handshake ends, without client certificates or revocation
            ' checks; a handshake failure or a False from validate throws out of Connect or
            ' ChangeSecurityProtocol.
            ssl_.AuthenticateAsClient(commonName_, Nothing, SslProtocols.Tls12, False)
        End Sub

        Private Function validate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal errors As SslPolicyErrors) As Boolean
            ' With a Verifier set, e.Valid alone decides, even when the framework reported errors;
            ' since VerifyEventArgs starts as True, a Verifier that never sets it accepts the
            ' certificate.
            If options_.VerificationType = CredentialVerification.Manual AndAlso options_.Verifier IsNot Nothing Then
                Dim e As New VerifyEventArgs
                Dim remote As Certificates.Certificate = Nothing
                If certificate IsNot Nothing Then remote = New Certificates.Certificate(certificate)
                options_.Verifier.Invoke(Me, remote, New Certificates.CertificateChain(certificate, chain, errors, commonName_), e)
                Return e.Valid
            End If
            ' Without a Verifier, only a certificate with no policy errors is accepted.
            Return errors = SslPolicyErrors.None
        End Function

        Public Shadows Function Send(ByVal buffer() As Byte, ByVal size As Integer, ByVal flags As SocketFlags) As Integer
            Return Send(buffer, 0, size, flags)
        End Function

        Public Shadows Function Send(ByVal buffer() As Byte, ByVal offset As Integer, ByVal size As Integer, ByVal flags As SocketFlags) As Integer
            If ssl_ Is Nothing Then Return MyBase.Send(buffer, offset, size, flags)
            ' Flushing on every call sends the data out at once; the full size is returned because
            ' SslStream.Write writes every byte or throws.
            ssl_.Write(buffer, offset, size)
            ssl_.Flush()
            Return size
        End Function

        Public Shadows Function Receive(ByVal buffer() As Byte, ByVal size As Integer, ByVal flags As SocketFlags) As Integer
            Return Receive(buffer, 0, size, flags)
        End Function

        Public Shadows Function Receive(ByVal buffer() As Byte, ByVal offset As Integer, ByVal size As Integer, ByVal flags As SocketFlags) As Integer
            If ssl_ Is Nothing Then Return MyBase.Receive(buffer, offset, size, flags)
            ' May return fewer bytes than size, and 0 once the peer has closed the TLS stream.
            Return ssl_.Read(buffer, offset, size)
        End Function

        Public Shadows Sub Close()
            If ssl_ IsNot Nothing Then
                ' Errors while disposing are swallowed so that the base socket is still closed
                ' below.
                Try
                    ssl_.Dispose()
                Catch
                End Try
                ssl_ = Nothing
            End If
            MyBase.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Stream over a SecureSocket; not seekable.
    ''' </summary>
    Public Class SecureNetworkStream
        Inherits IO.Stream

        ''' <summary>
        ''' Typed as SecureSocket so Read and Write reach its shadowing Send and Receive, which use
        ''' TLS once a handshake has run.
        ''' </summary>
        Private socket_ As SecureSocket

        Public Sub New(ByVal socket As SecureSocket)
            socket_ = socket
        End Sub

        Public Overrides ReadOnly Property CanRead() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property CanSeek() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property CanWrite() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property Length() As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Overrides Property Position() As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set(ByVal value As Long)
                Throw New NotSupportedException()
            End Set
        End Property
        ''' <summary>
        ''' Nothing is buffered here; SecureSocket.Send already flushes the TLS stream on every
        ''' write.
        ''' </summary>
        Public Overrides Sub Flush()
        End Sub
        Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            Return socket_.Receive(buffer, offset, count, SocketFlags.None)
        End Function
        Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            socket_.Send(buffer, offset, count, SocketFlags.None)
        End Sub
        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function
        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub
    End Class
End Namespace
