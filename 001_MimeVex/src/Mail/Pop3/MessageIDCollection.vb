' Collection of POP3 MessageID entries that can map a unique ID to its ordinal position.
Imports MimeVex.Mail.Common

Namespace Mail.Pop3

Public Class MessageIDCollection
    Inherits Collection

    Public Function Add(ByVal m As MessageID) As Integer
        pArray.Add(m)
        ' Returns 0 whatever position the item was added at.
        Return 0
    End Function

    Public Function GetOrdinalPositionFromUID(ByVal UID As String) As Integer
        Dim Item As MessageID
        ' Uses the ArrayList's own enumerator instead of the base cursor, so a lookup does not
        ' disturb a loop already running over the collection.
        Dim anEnumerator As IEnumerator = pArray.GetEnumerator

        While anEnumerator.MoveNext
            Item = CType(anEnumerator.Current, MessageID)
            If Item.UniqueID = UID Then
                Return Item.OrdinalPosition
            End If
        End While

        ' 0 is returned when no entry's UniqueID equals UID.
        Return 0
    End Function

    Public Default ReadOnly Property Item(ByVal i As Integer) As MessageID
        Get
            Return CType(pArray(i), MessageID)
        End Get
    End Property
End Class
End Namespace
