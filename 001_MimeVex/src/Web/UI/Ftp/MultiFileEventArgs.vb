Namespace Web.UI.Ftp
	''' <summary>
	''' Handlers take MultiFileEventArgs as the second parameter, in the sender and args shape.
	''' </summary>
	Public Delegate Sub MultiFileEventHandler(ByVal sender As Object, ByVal e As MultiFileEventArgs)
End Namespace
