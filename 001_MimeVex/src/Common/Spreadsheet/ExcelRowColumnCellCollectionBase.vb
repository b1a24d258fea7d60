' Base for collections owned by a worksheet. Derived classes fill the shared ArrayList through the
' protected Items property, while callers can only enumerate it and read Count.
Imports System.ComponentModel

Namespace Common.Spreadsheet
Public MustInherit Class ExcelRowColumnCellCollectionBase : Implements IEnumerable
    Private _parent As ExcelWorksheet
    Private _items As New ArrayList

    ''' <summary>
    ''' The constructor is protected and hidden from editor browsing, so only derived collections
    ''' create instances, each bound to its parent for life.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub New(ByVal parent As ExcelWorksheet)
        Me._parent = parent
    End Sub

    ''' <summary>
    ''' Enumeration uses the underlying list directly, so changing Items during a For Each makes the
    ''' ArrayList enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected ReadOnly Property Items() As ArrayList
        Get
            Return _items
        End Get
    End Property

    Friend ReadOnly Property Parent() As ExcelWorksheet
        Get
            Return _parent
        End Get
    End Property

End Class
End Namespace
