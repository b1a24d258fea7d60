Imports System
Namespace Mail.Encryption.Security
	''' <summary>
	''' Exception for the security code; each constructor passes its arguments unchanged to
	''' Exception.
	''' </summary>
	Friend Class SecurityException
		Inherits Exception
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(message As String, inner As Exception)
			MyBase.New(message, inner)
		End Sub
	End Class
End Namespace
