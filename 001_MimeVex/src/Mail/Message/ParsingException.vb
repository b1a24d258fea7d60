' The exception raised when message parsing fails, optionally carrying the underlying exception as
' its inner cause.
Namespace Mail.Message

    Public Class ParsingException
        Inherits Exception
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Public Sub New(ByVal Description As String, ByVal Inner As Exception)
            MyBase.New(Description, Inner)
        End Sub

    End Class

End Namespace
