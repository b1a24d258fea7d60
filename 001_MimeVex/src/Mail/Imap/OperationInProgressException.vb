' An Exception subclass for the IMAP namespace that adds only a message constructor and a
' message-with-inner-exception constructor.
Namespace Mail.Imap
    Public Class OperationInProgressException : Inherits Exception

        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub

        Public Sub New(ByVal s As String, ByVal e As Exception)
            MyBase.New(s, e)
        End Sub
    End Class
End Namespace
