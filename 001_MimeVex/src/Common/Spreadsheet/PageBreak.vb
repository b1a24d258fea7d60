' Holds a break position and the span it covers in three fields visible to the assembly, which
' subclasses expose as a row or a column. The copy constructor duplicates all three fields.
Namespace Common.Spreadsheet
Public Class PageBreak
    Friend breakIndex As Integer
    Friend firstLimit As Integer
    Friend lastLimit As Integer

    Friend Sub New(ByVal source As PageBreak)
        Me.New(source.breakIndex, source.firstLimit, source.lastLimit)
    End Sub

    Friend Sub New(ByVal breakIndex As Integer, ByVal firstLimit As Integer, ByVal lastLimit As Integer)
        Me.breakIndex = breakIndex
        Me.firstLimit = firstLimit
        Me.lastLimit = lastLimit
    End Sub

End Class
End Namespace
