Namespace Web.UI.Ftp
    ''' <summary>
    ''' The trace entry enum is CommandTraceEntryType, and it is declared in FtpTraceEntryType.vb.
    ''' </summary>
    Public Delegate Sub CommandTracedEventHandler(ByVal sender As Object, ByVal e As CommandTracedEventArgs)
End Namespace
