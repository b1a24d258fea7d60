' Holds parsed body parts in the pArray list of the shared Collection base. Parts are appended
' through the Friend Add method and read back either by index or by a lookup on format.
Imports MimeVex.Mail.Common

Namespace Mail.Message.Parse
    Public Class BodyPartCollection : Inherits Common.Collection
        Friend Sub Add(ByVal part As BodyPart)
            pArray.Add(part)
        End Sub 'Add
        Public Function GetBodyPart(ByVal format As BodyPartFormat) As BodyPart
            ' Reset rewinds the base enumerator before the scan. The first part whose Format
            ' matches is returned, and Nothing is returned when no part matches.
            Reset()
            For Each part As BodyPart In Me
                If part.Format = format Then
                    Return part
                End If
            Next part
            Return Nothing
        End Function 'GetBodyPart
        Public Sub New()

        End Sub 'New
        Default Public ReadOnly Property Item(ByVal index As Integer) As BodyPart
            Get
                Return DirectCast(pArray(index), BodyPart)
            End Get
        End Property 'Item
    End Class 'BodyPartCollection
End Namespace 'MimeVex.Mail.Message.Parse
