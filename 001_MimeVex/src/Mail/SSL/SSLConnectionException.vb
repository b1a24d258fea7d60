Namespace Mail.SSL
    ''' <summary>
    ''' Exception with a message only. No inner-exception constructor exists.
    ''' </summary>
    Friend Class SSLConnectionException
        Inherits Exception
        Public Sub New(ByVal str As String)
            MyBase.New(str)
        End Sub
    End Class
End Namespace
