' Represents the FTP STOU command: both constructors hand the fixed verb to FtpCommand, and
' ToString appends lineTerminator to the base text so it goes out as one line.
Namespace Web.UI.Ftp.Commands
    Public Class StoreUniqueCommand
        Inherits FtpCommand

#Region "declare constructors"

        Public Sub New()

            MyBase.New("STOU")

        End Sub

        Public Sub New(command As String)

            MyBase.New("STOU")

        End Sub

#End Region

#Region "declare public methods"

        Public Overrides Function ToString() As String

            Return MyBase.ToString & lineTerminator

        End Function

#End Region

    End Class
End Namespace
