' Typed collection of Recipient entries. The string overloads chain down to the three-argument
' Add, defaulting the display name to an empty string and the type to To.
Imports MimeVex.Mail.Common

Namespace Mail.Message

Public Class RecipientCollection
    Inherits Collection

    Public Sub Add(ByVal RecipientObj As Recipient)
        pArray.Add(RecipientObj)
    End Sub
    Public Sub Add(ByVal Email As String)
        Me.Add(Email, "", RecipientType.To)
    End Sub
    Public Sub Add(ByVal Email As String, ByVal Name As String)
        Me.Add(Email, Name, RecipientType.To)
    End Sub
    Public Sub Add(ByVal Email As String, ByVal Name As String, ByVal Type As RecipientType)
        pArray.Add(New Recipient(Email, Name, Type))
    End Sub


    ''' <summary>
    ''' The index must be in the range 0 to Count-1; the ArrayList throws otherwise.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal index As Integer) As Recipient
        Get
            Return CType(pArray(index), Recipient)
        End Get
    End Property
End Class
End Namespace
