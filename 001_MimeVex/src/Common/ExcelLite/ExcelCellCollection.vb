' Holds cells for a worksheet and grows on demand. Reading an index past the end first
' range-checks the index, then appends blank cells up to it. The copy constructor clones each
' source cell into the new parent.
Namespace Common.ExcelLite

    Public Class ExcelCellCollection
        Inherits ExcelRowColumnCellCollectionBase

        Friend Sub New(ByVal parent As ExcelWorksheet)
            MyBase.New(parent)
        End Sub

        Friend Sub New(ByVal parent As ExcelWorksheet, ByVal sourceCells As ExcelCellCollection)
            MyBase.New(parent)
            For Each c As ExcelCell In sourceCells
                Items.Add(New ExcelCell(Me.Parent, c))
            Next
        End Sub

        Private Sub AdjustArraySize(ByVal index As Integer)
            If index > Items.Count - 1 Then
                ExcelColumnCollection.ExceptionIfColumnOutOfRange(index)
                ' Appends index - (Count - 1) cells. With 3 cells and index 5 it adds 3, making
                ' indexes 0 through 5 valid.
                For i As Integer = 0 To index - (Items.Count - 1) - 1
                    Items.Add(New ExcelCell(Parent))
                Next
            End If
        End Sub


        ''' <summary>
        ''' Reading the indexer can add cells, so even a read changes Items.Count.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As ExcelCell
            Get
                AdjustArraySize(index)
                Return CType(Items(index), ExcelCell)
            End Get
        End Property

    End Class
End Namespace
