Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the ABOR command, which aborts the transfer in progress. The line carries no argument.
    ''' </summary>
    Public Class AbortCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("ABOR")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("ABOR")
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString & lineTerminator
        End Function

    End Class
End Namespace
