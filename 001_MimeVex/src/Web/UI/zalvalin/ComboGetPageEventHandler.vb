' Delegate for combo page requests, taking sender and ComboGetPageEventArgs.
Namespace Web.UI.zalvalin
    Public Delegate Sub ComboGetPageEventHandler(ByVal sender As Object, ByVal e As ComboGetPageEventArgs)
End Namespace
