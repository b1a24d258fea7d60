' Defines the handler signature for lookup-completed events, taking a sender and
' LookupCompletedEventArgs.
Namespace Common.Dns
    Public Delegate Sub LookupCompletedEventHandler(ByVal sender As Object, _
        ByVal e As LookupCompletedEventArgs)
End Namespace
