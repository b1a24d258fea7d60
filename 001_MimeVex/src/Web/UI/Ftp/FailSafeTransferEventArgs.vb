Namespace Web.UI.Ftp
    ''' <summary>
    ''' Handlers receive FailSafeTransferEventArgs and follow the sender and event-args convention.
    ''' </summary>
    Public Delegate Sub FailSafeTransferEventHandler(ByVal sender As Object, ByVal e As FailSafeTransferEventArgs)
End Namespace
