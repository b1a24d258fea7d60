Namespace Mail.Smtp

    Public Enum SMTPAuthMode
        None = 0
        AuthLogin = 1
        CramMD5 = 2
    End Enum

    ''' <summary>
    ''' RET parameter of MAIL FROM (delivery status notifications).
    ''' </summary>
    Public Enum DSNReturnFlags
        [Default] = 0
        Header = 1
        Message = 2
    End Enum

    ''' <summary>
    ''' Sending options: DSN return type and envelope ID, and pipelining when the server offers it.
    ''' </summary>
    Public Class Options
        Private returnFlags_ As DSNReturnFlags = DSNReturnFlags.Default
        Private dsnID_ As String = ""
        Private pipelining_ As Boolean = False

        Public Property ReturnFlags() As DSNReturnFlags
            Get
                Return returnFlags_
            End Get
            Set(ByVal value As DSNReturnFlags)
                returnFlags_ = value
            End Set
        End Property

        Public Property DSNID() As String
            Get
                Return dsnID_
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                dsnID_ = value
            End Set
        End Property

        Public Property Pipelining() As Boolean
            Get
                Return pipelining_
            End Get
            Set(ByVal value As Boolean)
                pipelining_ = value
            End Set
        End Property
    End Class
End Namespace
