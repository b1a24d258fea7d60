Namespace Mail.Smtp


#Region "Class"


    ''' <summary>
    ''' Represents SMTP server
    ''' </summary>
    Public Class SMTPServer
#Region "Private 成員"

        ''' <summary>
        ''' Settings held for an SMTP server; all are plain fields with no validation, and the
        ''' password is kept as an ordinary string.
        ''' </summary>
        Private account_ As String
        Private authMode_ As SMTPAuthMode
        Private name_ As String
        Private password_ As String
        ''' <summary>
        ''' These defaults apply unless a constructor or setter overrides them: port 25, the
        ''' standard SMTP port, and a timeout of 30000.
        ''' </summary>
        Private port_ As Integer = 25
        Private timeout_ As Integer = 30000

#End Region
        ''' <summary>
        ''' Every constructor except the six-argument one sets AuthMode to None, so Account and
        ''' Password stay Nothing until they are set through the properties.
        ''' </summary>
        Public Sub New()
            Me.authMode_ = SMTPAuthMode.None
        End Sub

        Public Sub New(ByVal Name As String)
            Me.authMode_ = SMTPAuthMode.None
            name_ = Name
        End Sub

        ''' <summary>
        ''' Each shorter constructor leaves the later settings at their field defaults; for example,
        ''' New("host", 587) keeps the timeout at 30000.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Port As Integer)
            Me.authMode_ = SMTPAuthMode.None
            name_ = Name
            port_ = Port
        End Sub

        Public Sub New(ByVal Name As String, ByVal Port As Integer, ByVal Timeout As Integer)
            Me.authMode_ = SMTPAuthMode.None
            name_ = Name
            port_ = Port
            timeout_ = Timeout
        End Sub

        ''' <summary>
        ''' The only constructor that takes an auth mode and credentials; it stores every value as
        ''' given, without range or null checks.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Port As Integer, ByVal Timeout As Integer, ByVal AuthMode As SMTPAuthMode, ByVal Account As String, ByVal Password As String)
            name_ = Name
            port_ = Port
            timeout_ = Timeout
            Me.authMode_ = AuthMode
            account_ = Account
            password_ = Password
        End Sub

#Region "Public 屬性"

        Public Property Account() As String
            Get
                Return account_
            End Get
            Set(ByVal value As String)
                account_ = value
            End Set
        End Property

        ''' <summary>
        ''' Changing AuthMode does not touch Account or Password; the three are set independently.
        ''' </summary>
        Public Property AuthMode() As SMTPAuthMode
            Get
                Return authMode_
            End Get
            Set(ByVal value As SMTPAuthMode)
                authMode_ = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return name_
            End Get
            Set(ByVal value As String)
                name_ = value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return password_
            End Get
            Set(ByVal value As String)
                password_ = value
            End Set
        End Property

        ''' <summary>
        ''' Any integer is accepted here, including zero or negative values.
        ''' </summary>
        Public Property Port() As Integer
            Get
                Return port_
            End Get
            Set(ByVal value As Integer)
                port_ = value
            End Set
        End Property

        Public Property Timeout() As Integer
            Get
                Return timeout_
            End Get
            Set(ByVal value As Integer)
                timeout_ = value
            End Set
        End Property

#End Region

    End Class

#End Region

#Region "Exception"

    ''' <summary>
    ''' Exception that carries an ImportErrors code along with the message and an optional inner
    ''' exception.
    ''' </summary>
    Public Class SMTPImportException
        Inherits System.Exception
        Private error_ As Message.Build.ImportErrors
        Public Sub New(ByVal description As String)
            MyBase.New(description)
            ' Constructors that take no code set ErrorCode to ImportErrors.GetResponse.
            error_ = MimeVex.Mail.Message.Build.ImportErrors.GetResponse
        End Sub
        Public Sub New(ByVal description As String, ByVal code As Message.Build.ImportErrors)
            MyBase.New(description)
            error_ = code
        End Sub
        Public Sub New(ByVal description As String, ByVal inner As System.Exception)
            MyBase.New(description, inner)
            error_ = MimeVex.Mail.Message.Build.ImportErrors.GetResponse
        End Sub
        Public Sub New(ByVal description As String, ByVal inner As System.Exception, ByVal code As Message.Build.ImportErrors)
            MyBase.New(description, inner)
            error_ = code
        End Sub
        ''' <summary>
        ''' Read-only, so the code can be set only when the exception is constructed.
        ''' </summary>
        Public ReadOnly Property ErrorCode() As Message.Build.ImportErrors
            Get
                Return Me.error_
            End Get
        End Property
    End Class

#End Region

End Namespace
