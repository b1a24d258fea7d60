' Exception type that carries a message, or a message together with the exception that caused it.
Imports Microsoft.VisualBasic
Imports System


Namespace Mail.Imap
	Public Class IMAP4InnerException
		Inherits Exception
		Public Sub New(ByVal s As String)
			MyBase.New(s)
		End Sub 'New

		Public Sub New(ByVal s As String, ByVal e As Exception)
			MyBase.New(s, e)
		End Sub 'New

	End Class 'IMAP4InnerException

End Namespace 'MimeVex.Mail.Imap
