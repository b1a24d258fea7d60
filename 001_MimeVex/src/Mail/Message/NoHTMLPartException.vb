' Declares an exception type whose two constructors only pass a description and optional inner
' exception to Exception.
Namespace Mail.Message
Public Class NoHTMLPartException
    Inherits Exception

    Public Sub New(ByVal Description As String)
        MyBase.New(Description)
    End Sub

    Public Sub New(ByVal Description As String, ByVal Inner As Exception)
        MyBase.New(Description, Inner)
    End Sub

End Class
End Namespace
