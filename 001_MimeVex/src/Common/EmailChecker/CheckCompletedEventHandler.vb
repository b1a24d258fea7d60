' Defines the handler signature for check-completed events, taking a sender and
' CheckCompletedEventArgs.
Imports System.Security.Permissions

Namespace Common.EmailChecker
    Public Delegate Sub CheckCompletedEventHandler(ByVal sender As Object, _
        ByVal e As CheckCompletedEventArgs)
End Namespace
