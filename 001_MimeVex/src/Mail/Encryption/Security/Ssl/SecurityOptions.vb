Namespace Mail.Encryption.Security.Ssl

    ''' <summary>
    ''' SecureSocket only compares this value with None, so any other member starts a handshake.
    ''' </summary>
    Public Enum SecureProtocol
        ''' <summary>Plain until ChangeSecurityProtocol.</summary>
        None = 0
        ''' <summary>TLS, negotiated as TLS 1.2.</summary>
        Tls1 = 1
    End Enum

    ''' <summary>The cipher choice is left to the framework's TLS layer.</summary>
    Public Enum SslAlgorithms
        SECURE_CIPHERS = 0
    End Enum

    Public Enum ConnectionEnd
        Client = 0
    End Enum

    Public Enum CredentialVerification
        ''' <summary>The Verifier decides whether the server certificate is accepted.</summary>
        Manual = 0
    End Enum

    ''' <summary>
    ''' Like Entity and AllowedAlgorithms, this is only stored; SecureSocket reads Protocol,
    ''' VerificationType and Verifier alone.
    ''' </summary>
    Public Enum SecurityFlags
        [Default] = 0
    End Enum

    ''' <summary>
    ''' Called synchronously inside the handshake on the thread running Connect or
    ''' ChangeSecurityProtocol; remote is Nothing when the server sent no certificate.
    ''' </summary>
    Public Delegate Sub CertVerifyEventHandler(ByVal socket As SecureSocket, ByVal remote As Certificates.Certificate, ByVal chain As Certificates.CertificateChain, ByVal e As VerifyEventArgs)

    Public Class VerifyEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Starts True, so a verifier has to set Valid to False to reject the server.
        ''' </summary>
        Private valid_ As Boolean = True
        Public Property Valid() As Boolean
            Get
                Return valid_
            End Get
            Set(ByVal value As Boolean)
                valid_ = value
            End Set
        End Property
    End Class

    Public Class SecurityOptions
        Private protocol_ As SecureProtocol
        Private algorithms_ As SslAlgorithms = SslAlgorithms.SECURE_CIPHERS
        Private entity_ As ConnectionEnd = ConnectionEnd.Client
        ''' <summary>
        ''' Manual is the enum's only member, so the outcome depends only on whether Verifier is
        ''' set.
        ''' </summary>
        Private verification_ As CredentialVerification = CredentialVerification.Manual
        ''' <summary>
        ''' Nothing leaves acceptance to the framework's policy errors alone.
        ''' </summary>
        Private verifier_ As CertVerifyEventHandler
        Private flags_ As SecurityFlags = SecurityFlags.Default

        ''' <summary>
        ''' Only the protocol is required; every other option starts at its enum's single member and
        ''' Verifier at Nothing.
        ''' </summary>
        Public Sub New(ByVal protocol As SecureProtocol)
            protocol_ = protocol
        End Sub

        Public Property Protocol() As SecureProtocol
            Get
                Return protocol_
            End Get
            Set(ByVal value As SecureProtocol)
                protocol_ = value
            End Set
        End Property
        Public Property AllowedAlgorithms() As SslAlgorithms
            Get
                Return algorithms_
            End Get
            Set(ByVal value As SslAlgorithms)
                algorithms_ = value
            End Set
        End Property
        Public Property Entity() As ConnectionEnd
            Get
                Return entity_
            End Get
            Set(ByVal value As ConnectionEnd)
                entity_ = value
            End Set
        End Property
        Public Property VerificationType() As CredentialVerification
            Get
                Return verification_
            End Get
            Set(ByVal value As CredentialVerification)
                verification_ = value
            End Set
        End Property
        Public Property Verifier() As CertVerifyEventHandler
            Get
                Return verifier_
            End Get
            Set(ByVal value As CertVerifyEventHandler)
                verifier_ = value
            End Set
        End Property
        Public Property Flags() As SecurityFlags
            Get
                Return flags_
            End Get
            Set(ByVal value As SecurityFlags)
                flags_ = value
            End Set
        End Property
    End Class
End Namespace
