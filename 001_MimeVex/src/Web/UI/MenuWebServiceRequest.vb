' Holds a single free-form string parameter for a menu web service request.
Namespace Web.UI

    Public Class MenuWebServiceRequest
        Public CustomParameter As String
    End Class
End Namespace
