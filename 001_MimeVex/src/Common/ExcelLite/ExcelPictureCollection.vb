Namespace Common.ExcelLite
    ''' <summary>
    ''' The pictures of a worksheet; each ExcelPicture knows its own position here.
    ''' </summary>
    Public Class ExcelPictureCollection
        Private items As New ArrayList

        ''' <summary>
        ''' Removes the picture at index and renumbers those after it, so their stored indexes
        ''' stay current.
        ''' </summary>
        Friend Sub DeleteInternal(ByVal index As Integer)
            items.RemoveAt(index)
            For i As Integer = index To items.Count - 1
                CType(items(i), ExcelPicture).Index = i
            Next
        End Sub
    End Class
End Namespace
