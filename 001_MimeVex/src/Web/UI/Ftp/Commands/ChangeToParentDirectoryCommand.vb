Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the CDUP command, which changes to the parent directory. The line carries no argument.
    ''' </summary>
    Public Class ChangeToParentDirectoryCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("CDUP")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("CDUP")
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString & lineTerminator
        End Function

    End Class
End Namespace
