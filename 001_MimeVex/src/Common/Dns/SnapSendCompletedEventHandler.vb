' Defines the handler signature for send-completed events, taking a sender and
' SendCompletedEventArgs.
Namespace Common.Dns
    Public Delegate Sub SendCompletedEventHandler(ByVal sender As Object, _
        ByVal e As SendCompletedEventArgs)
End Namespace
