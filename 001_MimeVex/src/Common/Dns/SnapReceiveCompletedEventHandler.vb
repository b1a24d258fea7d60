' Defines the handler signature for receive-completed events, taking a sender and
' ReceiveCompletedEventArgs.
Namespace Common.Dns
    Public Delegate Sub ReceiveCompletedEventHandler(ByVal sender As Object, _
        ByVal e As ReceiveCompletedEventArgs)
End Namespace
