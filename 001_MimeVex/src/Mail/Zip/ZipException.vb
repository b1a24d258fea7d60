' The internal exception type for zip handling errors, with or without a message.
Namespace Mail.Zip

    Friend Class ZipException
        Inherits System.Exception
        Public Sub New()
            'provided for 0 arg constructor
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New(msg)
        End Sub
    End Class

End Namespace
