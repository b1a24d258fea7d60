Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the PASS command, which sends the password after USER.
    ''' </summary>
    Public Class PasswordCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("PASS")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("PASS")
            Me.m_password = FtpCommand.ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString & " " & Me.m_password & lineTerminator
        End Function

        ''' <summary>
        ''' The password is masked in the trace.
        ''' </summary>
        Public Overrides Function ToTraceString() As String
            Return MyBase.ToString & " ****" & lineTerminator
        End Function

        Public Property Password() As String
            Get
                Return Me.m_password
            End Get
            Set(ByVal value As String)
                Me.m_password = value
            End Set
        End Property

        Private m_password As String
    End Class
End Namespace
