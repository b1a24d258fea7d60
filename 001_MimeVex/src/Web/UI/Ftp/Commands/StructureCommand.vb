Namespace Web.UI.Ftp.Commands

    '//
    '// Represents an FTP command containing
    '// structure information.
    '// 
    Public Class StructureCommand
        Inherits FtpCommand

        '// The file structure code
        Private Const fileStructureCode As Char = "F"c

        '// The page structure code
        Private Const pageStructureCode As Char = "P"c

        '// The record structure code
        Private Const recordStructureCode As Char = "R"c

        '// The structure code
        Private _structureCode As Char = "F"c

        Public Sub New()
            MyBase.New("STRU")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("STRU")
            ' Only the first character of the parsed parameters is kept. Without this argument the
            ' code stays "F".
            _structureCode = ParseParameters(command)(0)
        End Sub

        Public Overrides Function ToString() As String
            ' The code follows the keyword after one space, for example "STRU F".
            Return MyBase.ToString() & " " & _structureCode & lineTerminator
        End Function

        Public Property StructureCode() As Char
            Get
                Return _structureCode
            End Get
            Set(ByVal Value As Char)
                _structureCode = Value
            End Set
        End Property
    End Class

End Namespace
