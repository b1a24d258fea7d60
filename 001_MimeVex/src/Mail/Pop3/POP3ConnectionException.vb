' Exception type that carries a message and, optionally, the inner exception that caused it.
Namespace Mail.Pop3
Public Class POP3ConnectionException
    Inherits System.Exception
    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub 'New

    Public Sub New(ByVal str As String, ByVal inner As Exception)
        MyBase.New(str, inner)
    End Sub 'New
End Class 'POP3ConnectionException
End Namespace
