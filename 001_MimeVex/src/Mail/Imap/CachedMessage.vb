' Declares an exception that only passes a message and an optional inner exception to Exception,
' plus a field-only holder for one message's date, envelope, flags, header text, number, size and
' uid.
Namespace Mail.Imap
Public Class IMAP4BadException
    Inherits Exception

    Public Sub New(ByVal s As String)
        MyBase.New(s)
    End Sub

    Public Sub New(ByVal s As String, ByVal e As Exception)
        MyBase.New(s, e)
    End Sub

End Class
Friend Class CachedMessage

    Friend date_ As String
    Friend envelope_ As Envelope
    Friend flags_ As String
    Friend header_fields_ As String
    Friend no_ As Integer
    Friend size_ As Integer
    Friend uid_ As UInteger

End Class
End Namespace 'MimeVex.Mail.Imap
