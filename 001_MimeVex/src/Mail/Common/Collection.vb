' Base list for the mail collections. It wraps an ArrayList and acts as its own enumerator with a
' single cursor. GetEnumerator resets that cursor and returns the same instance, so two loops
' running over one collection at once share the position.
Namespace Mail.Common

Public MustInherit Class Collection
    Implements IEnumerable, IEnumerator

    Protected pArray As ArrayList
    Private pos_ As Integer

    Public Sub New()
        pArray = New ArrayList
        pos_ = -1
    End Sub

    Public Sub Clear()
        pArray.Clear()
    End Sub

    Public Function GetAsDataSet() As DataSet
        Return Nothing
    End Function

    Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        pos_ = -1
        Return Me
    End Function

    Public Function GetLastItem() As Object
        ' An empty list yields Nothing instead of throwing.
        If pArray.Count = 0 Then
            Return Nothing
        End If
        Return pArray(pArray.Count - 1)
    End Function

    Public Overridable Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' Advances while a next item exists. At the end, pos_ goes back to -1 so the next loop
        ' starts over; for example, with 3 items pos_ goes 0, 1, 2, and then the call returns
        ' False.
        If pos_ < pArray.Count - 1 Then
            pos_ += 1
            Return True
        End If
        pos_ = -1
        Return False
    End Function

    Public Sub Remove(ByVal Obj As Object)
        pArray.Remove(Obj)
    End Sub

    Public Overridable Sub Reset() Implements IEnumerator.Reset
        pos_ = -1
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return pArray.Count
        End Get
    End Property

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Valid only after MoveNext has returned True; at position -1 the ArrayList index is
            ' out of range.
            Return pArray(pos_)
        End Get
    End Property
End Class

End Namespace
