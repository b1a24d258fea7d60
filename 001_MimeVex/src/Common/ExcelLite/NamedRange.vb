' A named cell range tied to its owning collection by position. It keeps the name, range and
' options supplied at construction and exposes them read-only. Delete asks the parent collection
' to remove the entry at the stored index.
Namespace Common.ExcelLite
    Public Class NamedRange
        ''' <summary>
        ''' The position in the parent collection, set once at construction and passed back by
        ''' Delete.
        ''' </summary>
        Private index As Integer
        Private _name As String
        Private _options As Object()
        Private parent As NamedRangeCollection
        Private _range As CellRange


        Friend Sub New(ByVal parent As NamedRangeCollection, ByVal index As Integer, ByVal options As Object(), ByVal name As String, ByVal range As CellRange)
            Me.parent = parent
            Me.index = index
            Me._options = options
            Me._name = name
            Me._range = range
        End Sub

        Public Sub Delete()
            Me.parent.DeleteInternal(Me.index)
        End Sub


        ' Properties
        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        ''' <summary>
        ''' The options are returned as the same array that was passed in, not a copy.
        ''' </summary>
        Friend ReadOnly Property Options() As Object()
            Get
                Return Me._options
            End Get
        End Property

        Public ReadOnly Property Range() As CellRange
            Get
                Return Me._range
            End Get
        End Property
    End Class
End Namespace
