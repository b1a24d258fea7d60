' Represents the USER command and its user name, which is either set directly or parsed from
' received command text, and writes it back out as a command line.
Namespace Web.UI.Ftp.Commands
    Public Class UserNameCommand
        Inherits FtpCommand
        Public Sub New()
            MyBase.New("USER")
        End Sub

        ''' <summary>
        ''' Both constructors give the base the fixed verb USER. This one also keeps the parameters
        ''' parsed from the given command text as the user name.
        ''' </summary>
        Public Sub New(ByVal command As String)
            MyBase.New("USER")
            Me.m_userName = FtpCommand.ParseParameters(command)
        End Sub

        ''' <summary>
        ''' With no user name set, VB's &amp; treats Nothing as empty, so the result is the base
        ''' text, a space and the terminator.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.ToString & " " & Me.m_userName & lineTerminator
        End Function

        Public Property UserName() As String
            Get
                Return Me.m_userName
            End Get
            Set(ByVal value As String)
                Me.m_userName = value
            End Set
        End Property

        Private m_userName As String
    End Class
End Namespace
