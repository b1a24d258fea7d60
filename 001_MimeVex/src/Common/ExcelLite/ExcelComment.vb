' Exposes a cell comment's visibility and text as properties that pass straight through to a
' CommentShape. The shape also records the comment's row and column as 16-bit values.
Namespace Common.ExcelLite
    Public Class ExcelComment
        ''' <summary>
        ''' Only the Shape setter assigns this field. Every other member reads or writes through it.
        ''' </summary>
        Private _shape As CommentShape


        Friend Sub New()
        End Sub

        Friend Sub SetColumn(ByVal column As Integer)
            ' CType to UShort is checked, so a negative value or one above 65535 throws
            ' OverflowException instead of wrapping.
            Me._shape.Column = CType(column, UShort)
        End Sub

        Friend Sub SetRow(ByVal row As Integer)
            Me._shape.Row = CType(row, UShort)
        End Sub


        ' Properties
        Public Property IsVisible() As Boolean
            Get
                Return Me._shape.IsVisible
            End Get
            Set(ByVal value As Boolean)
                Me._shape.IsVisible = value
            End Set
        End Property

        Friend Property Shape() As CommentShape
            Get
                Return Me._shape
            End Get
            Set(ByVal value As CommentShape)
                Me._shape = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Me._shape.Text
            End Get
            Set(ByVal value As String)
                Me._shape.Text = value
            End Set
        End Property

    End Class
End Namespace
