Namespace Common.EmailValidator.Exception
    ''' <summary>
    ''' Raised by the DNS message codec for a header it cannot accept.
    ''' </summary>
    Public Class DnsException
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
