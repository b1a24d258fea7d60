Namespace Web.UI.Ftp.Commands

	''' <summary>
	''' This class implements the FTP command RNTO.
	''' </summary>
	Public Class RenameToCommand
		Inherits FtpCommand

		Private myPathName As String

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			' Under FTP, a server accepts RNTO only straight after a rename-from command, so the
			' caller must send the two in that order.
			MyBase.New("RNTO")
		End Sub

		''' <summary>
		''' Creates a rename To command given the command from the server.
		''' </summary>
		''' <param name="command">Command to parse.</param>
		Public Sub New(ByVal command As String)
			' The parameters of the given command text become the new path name.
			MyBase.New("RNTO")
			' Parse the parameters
			Me.myPathName = FtpCommand.ParseParameters(command)
		End Sub

		''' <summary>
		''' Returns a string as a command to the server
		''' </summary>
		''' <returns>String representing This class</returns>
		Public Overrides Function ToString() As String
			' Call the base
			Return (MyBase.ToString() & " " & Me.myPathName & FtpCommand.lineTerminator)
		End Function

		''' <value>Returns and sets the path name</value>
		Public Property PathName() As String
			Get
				' The name is written after a single space with no quoting, so it is sent exactly
				' as stored.
				Return (Me.myPathName)
			End Get
			Set(ByVal value As String)
				Me.myPathName = value
			End Set
		End Property

	End Class

End Namespace
