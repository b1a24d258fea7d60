Imports System.Text

Namespace Web.UI.Ftp.Commands
Public Class HelpCommand
	Inherits FtpCommand

	' The HELP command causes the server to send helpful information
	' regarding its implementation status over the control connection
	' to the user.  The command may take an argument (e.g., any
	' command name) and return more specific information as a
	' response. 

	Private argumentValue As String

	Public Sub New()
		MyBase.New("HELP")
	End Sub

	Public Sub New(ByVal command As String)
		MyBase.New("HELP")

		' The stored argument is whatever ParseOptionalParameters returns for the given text.
		Me.argumentValue = ParseOptionalParameters(command)
	End Sub

	Public Overrides Function ToString() As String
		Dim buf As New StringBuilder

		buf.Append(MyBase.ToString)

		' A null or empty argument sends a bare HELP line. Otherwise one space separates HELP and
		' its argument.
		If Not (argumentValue Is Nothing) AndAlso _
			argumentValue.Length > 0 Then
			buf.Append(" ")
			buf.Append(argumentValue)
		End If

		buf.Append(lineTerminator)

		Return buf.ToString
	End Function

	Property Argument() As String
		Get
			Return argumentValue
		End Get
		Set(ByVal value As String)
			argumentValue = value
		End Set
	End Property

End Class
End Namespace
