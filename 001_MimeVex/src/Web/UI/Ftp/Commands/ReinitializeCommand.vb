Namespace Web.UI.Ftp.Commands

	''' <summary>
	''' Represents the REIN FTP command used to flush account information and reinitialize the server.
	''' </summary>
	Public Class ReinitializeCommand
		Inherits FtpCommand

		''' <summary>
		''' Creates a new <see cref="ReinitializeCommand"></see> object.
		''' </summary>		
		Public Sub New()
			MyBase.New("REIN")
		End Sub

		''' <summary>
		''' The argument is ignored; the command is always REIN.
		''' </summary>
		Public Sub New(ByVal command As String)
			MyBase.New("REIN")
		End Sub

		Public Overrides Function ToString() As String

			' The line terminator is added so the command goes out as a complete line.
			Return MyBase.ToString() & lineTerminator

		End Function

	End Class

	''' <summary>
	''' Represents the QUIT FTP command used to terminate a user session.
	''' </summary>
	Public Class QuitCommand
		Inherits FtpCommand

		''' <summary>
		''' Creates a new <see cref="QuitCommand"></see> object.
		''' </summary>		
		Public Sub New()
			MyBase.New("QUIT")
		End Sub

		''' <summary>
		''' The argument is ignored; the command is always QUIT.
		''' </summary>
		Public Sub New(ByVal command As String)
			MyBase.New("QUIT")
		End Sub

		Public Overrides Function ToString() As String

			Return MyBase.ToString() & lineTerminator

		End Function

	End Class

End Namespace
