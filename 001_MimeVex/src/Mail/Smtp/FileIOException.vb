' Exception type that carries a message and, optionally, the exception that caused it.
Namespace Mail.Smtp
Public Class FileIOException
	Inherits Exception
	Public Sub New(ByVal s As String)
		MyBase.New(s)
	End Sub


	Public Sub New(ByVal s As String, ByVal e As Exception)
		MyBase.New(s, e)
	End Sub
End Class
End Namespace
