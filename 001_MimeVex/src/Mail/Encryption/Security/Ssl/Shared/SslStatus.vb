Namespace Mail.Encryption.Security.Ssl.Shared
    ''' <summary>
    ''' Its only member is OK, with value zero.
    ''' </summary>
    Friend Enum SslStatus
        OK = 0
    End Enum
End Namespace
