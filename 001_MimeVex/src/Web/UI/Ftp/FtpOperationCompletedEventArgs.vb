' Delegate for completed FTP operations, taking sender and FtpOperationCompletedEventArgs.
Namespace Web.UI.Ftp
    Public Delegate Sub FtpOperationCompletedEventHandler(ByVal sender As Object, ByVal e As FtpOperationCompletedEventArgs)
End Namespace
