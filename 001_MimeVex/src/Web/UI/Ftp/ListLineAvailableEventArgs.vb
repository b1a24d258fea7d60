Namespace Web.UI.Ftp
	''' <remarks>
	''' This delegate specifies event handlers for <see cref="FtpClientConnection.ListLineAvailable">ListLineAvailable</see>
	''' event.
	''' </remarks>
    Public Delegate Sub ListLineAvailableEventHandler(ByVal sender As Object, ByVal e As ListLineAvailableEventArgs)
End Namespace
