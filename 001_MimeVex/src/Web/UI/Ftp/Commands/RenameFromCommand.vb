' Builds the RNFR command, which holds the path to rename, either set through PathName or taken
' from a parsed command string.
Namespace Web.UI.Ftp.Commands

    '// 
    '// Represents a Rename From FTP command.
    '//
    Public Class RenameFromCommand
        Inherits FtpCommand

        Private _pathName As String

        Public Sub New()
            MyBase.New("RNFR")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("RNFR")
            _pathName = ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String
            ' Adds a space and the path to the base text; a path that was never set concatenates
            ' as empty.
            Return MyBase.ToString() & " " & _pathName & lineTerminator
        End Function

        Public Property PathName() As String
            Get
                Return _pathName
            End Get
            Set(ByVal Value As String)
                _pathName = Value
            End Set
        End Property
    End Class

End Namespace
