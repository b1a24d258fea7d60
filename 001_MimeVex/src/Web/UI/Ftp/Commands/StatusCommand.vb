Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the STAT command, which asks for the server status. The line carries no argument.
    ''' </summary>
    Public Class StatusCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("STAT")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("STAT")
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString & lineTerminator
        End Function

    End Class
End Namespace
