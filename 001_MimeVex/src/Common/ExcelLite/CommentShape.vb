Namespace Common.ExcelLite
    ''' <summary>
    ''' The state of a cell comment (its NOTE data): anchor cell, visibility and text.
    ''' </summary>
    Friend Class CommentShape
        Friend Row As UShort
        Friend Column As UShort
        Friend IsVisible As Boolean
        Friend Text As String
    End Class
End Namespace
