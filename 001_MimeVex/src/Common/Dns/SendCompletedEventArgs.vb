Namespace Common.Dns
    ''' <summary>
    ''' Carries the IAsyncResult of a finished send. The constructor is Friend, so only this
    ''' assembly creates instances.
    ''' </summary>
    Public Class SendCompletedEventArgs
        Inherits EventArgs

        Private _asyncResult As IAsyncResult

        Friend Sub New(ByVal asyncResult As IAsyncResult)
            Me._asyncResult = asyncResult
        End Sub

#Region "Properties"

        Public ReadOnly Property AsyncResult() As IAsyncResult
            Get
                Return Me._asyncResult
            End Get
        End Property

#End Region

    End Class
End Namespace
