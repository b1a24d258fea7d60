' Orders GridItems by the value at the sort column's ColumnIndex, for GridItemCollection.Sort. The
' column's DataType chooses the comparison: String compares case-insensitively, while Integer,
' Decimal, Double and DateTime compare by value. Any other type makes every pair compare as equal.
Imports System.Collections

Namespace Web.UI
    Friend Class GridItemSortComparer
        Implements IComparer

        ''' <summary>
        ''' Created on the first string comparison and then reused.
        ''' </summary>
        Private comparer As IComparer = Nothing

#Region "Public Properties"
        Public Column As GridColumn
        Public Descending As Boolean
#End Region

#Region "IComparer Methods"
        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            ' Column must be set before sorting, or this line fails.
            Dim oValue1 As Object = CType(x, GridItem)(Column.ColumnIndex)
            Dim oValue2 As Object = CType(y, GridItem)(Column.ColumnIndex)
            ' Descending order swaps the two values instead of negating the result.
            If Descending Then
                Dim oTemp As Object = oValue1
                oValue1 = oValue2
                oValue2 = oTemp
            End If

            If Column.DataType Is GetType(String) Then
                If Me.comparer Is Nothing Then
                    comparer = New CaseInsensitiveComparer
                End If
                Return comparer.Compare(oValue1, oValue2)

            ElseIf Column.DataType Is GetType(Integer) Then
                ' A value boxed as any other type, such as Long, throws InvalidCastException.
                Dim iValue1 As Integer = DirectCast(oValue1, Integer)
                Dim iValue2 As Integer = DirectCast(oValue2, Integer)

                ' Comparing 3 and 7 gives -1, and with Descending the swap compares 7 and 3
                ' instead, giving 1.
                If iValue1 <> iValue2 Then
                    If iValue1 > iValue2 Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
                Return 0

            ElseIf Column.DataType Is GetType(Decimal) Then
                Dim iValue1 As Decimal = DirectCast(oValue1, Decimal)
                Dim iValue2 As Decimal = DirectCast(oValue2, Decimal)

                If iValue1 <> iValue2 Then
                    If iValue1 > iValue2 Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
                Return 0

            ElseIf Column.DataType Is GetType(Double) Then
                Dim iValue1 As Double = DirectCast(oValue1, Double)
                Dim iValue2 As Double = DirectCast(oValue2, Double)

                If iValue1 <> iValue2 Then
                    If iValue1 > iValue2 Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
                Return 0

            ElseIf Column.DataType Is GetType(DateTime) Then
                Dim iValue1 As DateTime = DirectCast(oValue1, DateTime)
                Dim iValue2 As DateTime = DirectCast(oValue2, DateTime)
                If iValue1 <> iValue2 Then
                    If iValue1 > iValue2 Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
                Return 0
            End If

            ' For data types not listed above, every item counts as equal, so the sort does not
            ' order them.
            Return 0

        End Function
#End Region

    End Class

End Namespace
