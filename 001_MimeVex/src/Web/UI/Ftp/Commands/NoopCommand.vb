Namespace Web.UI.Ftp.Commands

    '// 
    '// Represents a NO OP FTP command which does nothing.
    '//
    Public Class NoopCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("NOOP")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("NOOP")
        End Sub

        Public Overrides Function ToString() As String
            ' Only the command keyword and the line terminator are sent; no parameters follow.
            Return MyBase.ToString() & lineTerminator
        End Function
    End Class

End Namespace
