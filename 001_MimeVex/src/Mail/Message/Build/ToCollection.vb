Namespace Mail.Message.Build

'Represents a collection of To or Cc Addressee( i.e. will be found in a visible
'part of a message)
Friend Class ToCollection
    Inherits AddresseeCollection

#Region "Public Methods"

    Public Overloads Sub Add(ByVal email As String, ByVal type As AddresseeType)
        Me.Add(New Addressee(email, Nothing, type))
    End Sub

    Public Overloads Sub Add(ByVal email As String, ByVal name As String, ByVal type As AddresseeType)
        Me.Add(New Addressee(email, name, type))
    End Sub

#End Region

End Class


End Namespace
