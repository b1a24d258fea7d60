' Delegate for data-transferred notifications, taking sender and DataTransferredEventArgs.
Namespace Web.UI.Ftp
	Public Delegate Sub DataTransferredEventHandler(ByVal sender As Object, ByVal e As DataTransferredEventArgs)
End Namespace
