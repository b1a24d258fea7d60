Imports System

Namespace Mail.Pop3
	''' <summary>
	''' Exception that carries a message and an optional inner exception straight to Exception's
	''' constructors.
	''' </summary>
	Public Class POP3CancelException
		Inherits Exception
		Public Sub New(str As String)
			MyBase.New(str)
		End Sub
		Public Sub New(str As String, inner As Exception)
			MyBase.New(str, inner)
		End Sub
	End Class
End Namespace
