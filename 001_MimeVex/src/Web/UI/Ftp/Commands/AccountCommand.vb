Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the ACCT command, which sends account information after PASS.
    ''' </summary>
    Public Class AccountCommand
        Inherits FtpCommand

        ''' <summary>
        ''' AccountInformation stays Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New("ACCT")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("ACCT")
            ' The whole received line goes to ParseParameters, and its result becomes the account
            ' text.
            Me.m_accountInformation = FtpCommand.ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String
            ' The base text, one space, the account text, then lineTerminator. With Nothing, &
            ' treats it as empty, so the space still appears.
            Return MyBase.ToString & " " & Me.m_accountInformation & lineTerminator
        End Function

        Public Property AccountInformation() As String
            Get
                Return Me.m_accountInformation
            End Get
            Set(ByVal value As String)
                Me.m_accountInformation = value
            End Set
        End Property

        Private m_accountInformation As String
    End Class
End Namespace
