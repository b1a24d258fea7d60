' Typed collection of CustomHeader items built on the shared Collection base. Headers can be added
' as objects or as name/value pairs and are read by index.
Imports MimeVex.Mail.Common

Namespace Mail.Message.Build
Public Class CustomHeaderCollection
    Inherits Collection

    Public Sub Add(ByVal header As CustomHeader)
        pArray.Add(header)
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Value As String)
        pArray.Add(New CustomHeader(Name, Value))
    End Sub

    Public Default ReadOnly Property Item(ByVal index As Integer) As CustomHeader
        Get
            Return CType(pArray(index), CustomHeader)
        End Get
    End Property
End Class
End Namespace
