' Represents the FTP MODE command as one transfer-mode character and turns it into the command
' line sent to the server. The mode starts as stream ('S'). It can be set through TransferMode or
' taken from a received command string.
Namespace Web.UI.Ftp.Commands

    Public Class ModeCommand
        Inherits FtpCommand

        Private Const blockTransferMode As Char = "B"c
        Private Const compressedTransferMode As Char = "C"c
        Private Const streamTransferMode As Char = "S"c
        Private _transferMode As Char = streamTransferMode

        Public Sub New()
            MyBase.New("MODE")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("MODE")
            ' Uses the first character of the first parsed parameter, so a parameter "S" sets 'S'.
            _transferMode = FtpCommand.ParseParameters(command)(0)
        End Sub

        Public Overrides Function ToString() As String
            ' For example, this yields the base text, a space and 'S', followed by lineTerminator.
            Return String.Concat(MyBase.ToString(), " ", _transferMode, lineTerminator)
        End Function

        Public Property TransferMode() As Char
            Get
                Return _transferMode
            End Get
            Set(ByVal value As Char)
                _transferMode = value
            End Set
        End Property
    End Class
End Namespace
