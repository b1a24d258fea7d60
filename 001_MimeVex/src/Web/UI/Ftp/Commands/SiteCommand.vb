Namespace Web.UI.Ftp.Commands

	''' <summary>
	''' This class implements the FTP command SITE
	''' The SITE command provides a means of sending server-specific commands. The 
	''' arguments to the SITE command will vary between different servers.
	''' </summary>
	Public Class SiteCommand
		Inherits FtpCommand

		''' <summary>
		''' Stays Nothing when the parameterless constructor is used and Arguments is never set.
		''' </summary>
		Private myArguments As String

		''' <summary>
		''' Creates a site command with no arguments.
		''' </summary>
		Public Sub New()
			MyBase.New("SITE")
		End Sub

		''' <summary>
		''' Creates a site command from the given command.
		''' </summary>
		Public Sub New(ByVal command As String)
			' Only the parameters are kept from the given command text. The verb is always SITE.
			MyBase.New("SITE")
			' Parse the parameters
			Me.myArguments = FtpCommand.ParseParameters(command)
		End Sub

		''' <summary>
		''' Outputs the site command to the server.
		''' </summary>
		Public Overrides Function ToString() As String
			' Call the base
			Return (MyBase.ToString() & " " & Me.myArguments & FtpCommand.lineTerminator)
		End Function

		''' <value>Returns and sets the site command arguments</value>
		Public Property Arguments() As String
			Get
				' The arguments are sent as given and are not checked, since they differ between
				' servers.
				Return (Me.myArguments)
			End Get
			Set(ByVal value As String)
				Me.myArguments = value
			End Set
		End Property

	End Class

End Namespace
