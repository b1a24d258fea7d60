Namespace Mail.Message.Build
    ''' <summary>
    ''' Holds one address, its display name and its role; all three are fixed at construction, and
    ''' nothing here checks the email or name for Nothing or form.
    ''' </summary>
    Friend Class Addressee
        Private email_ As String
        Private name_ As String
        Private type_ As AddresseeType

        Public Sub New(ByVal email As String, ByVal name As String, ByVal type As AddresseeType)
            email_ = email
            name_ = name
            type_ = type
        End Sub

        Public ReadOnly Property EmailAddress() As String
            Get
                Return email_
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return name_
            End Get
        End Property

        Public ReadOnly Property Type() As AddresseeType
            Get
                Return type_
            End Get
        End Property
    End Class

    Friend Class AddresseeCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal a As Addressee)
            pArray.Add(a)
        End Sub

        ''' <summary>
        ''' This overload always records the addressee as a To recipient; a CC or BCC entry has to
        ''' be built as an Addressee with that type and passed to the other overload.
        ''' </summary>
        Public Sub Add(ByVal email As String, ByVal name As String)
            pArray.Add(New Addressee(email, name, AddresseeType.To))
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Addressee
            Get
                ' CType throws InvalidCastException if the stored entry is not an Addressee.
                Return CType(pArray(i), Addressee)
            End Get
        End Property
    End Class
End Namespace
