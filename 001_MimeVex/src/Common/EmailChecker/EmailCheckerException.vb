Namespace Common.EmailChecker
    ''' <summary>
    ''' MailServer throws this when a connection times out, when the server closes the link, or when
    ''' an exchange has no address.
    ''' </summary>
    Public Class EmailCheckerException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Wraps the IAsyncResult of a finished check. The Friend constructor limits creation to this
    ''' assembly.
    ''' </summary>
    Public Class CheckCompletedEventArgs
        Inherits EventArgs

        Private _asyncResult As IAsyncResult

        Friend Sub New(ByVal asyncResult As IAsyncResult)
            Me._asyncResult = asyncResult
        End Sub

        Public ReadOnly Property AsyncResult() As IAsyncResult
            Get
                Return Me._asyncResult
            End Get
        End Property
    End Class
End Namespace
