' Friend exception holding a message and an optional inner cause, visible only within its
' assembly.
Option Explicit On 
Option Strict On

Namespace Mail.Smtp
	Friend Class SMTPInnerException
		Inherits Exception

		Public Sub New(ByVal str As String)
			MyBase.New(str)
		End Sub

		Public Sub New(ByVal str As String, ByVal e As Exception)
			MyBase.New(str, e)
		End Sub
	End Class
End Namespace
