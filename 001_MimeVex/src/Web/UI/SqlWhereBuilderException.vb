' Exception for where-builder failures, with an optional message.
Namespace Web.UI
Public Class SqlWhereBuilderException
	Inherits ApplicationException

	Public Sub New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

End Class
End Namespace
