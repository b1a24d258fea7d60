Namespace Mail
    ''' <summary>
    ''' Log hook the transports call with each line sent or received.
    ''' </summary>
    Public Delegate Function WriteToLog(ByVal str As String) As Long
End Namespace
