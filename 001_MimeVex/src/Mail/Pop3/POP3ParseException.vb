' Raised when a POP3 reply cannot be parsed into the expected fields, optionally wrapping the
' cause.
Option Explicit On 
Option Strict On

Namespace Mail.Pop3
	Public Class POP3ParseException
		Inherits Exception

		Public Sub New(ByVal str As String)
			MyBase.New(str)
		End Sub

		Public Sub New(ByVal str As String, ByVal inner As Exception)
			MyBase.New(str, inner)
		End Sub
	End Class
End Namespace
