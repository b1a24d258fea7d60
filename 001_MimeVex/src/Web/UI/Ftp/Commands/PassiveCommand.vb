Namespace Web.UI.Ftp.Commands

	''' <summary>
	''' Requests the passive transfer mode, in which the server
	''' waits for the client to open the data connection.
	''' </summary>
	Public Class PassiveCommand
		Inherits FtpCommand

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			MyBase.New("PASV")
		End Sub

		''' <summary>
		''' PASV takes no parameters, so the command text is ignored.
		''' </summary>
		Public Sub New(ByVal command As String)
			MyBase.New("PASV")
		End Sub

		''' <summary>
		''' Returns a string as a command to the server
		''' </summary>
		''' <returns>String representing this class</returns>
		Public Overrides Function ToString() As String
			' Call the base
			Return (MyBase.ToString() & FtpCommand.lineTerminator)
		End Function

	End Class

End Namespace
