Namespace Web.UI
    ''' <summary>
    ''' One row of a grid level. It holds one value per column of its data row, in data-source
    ''' order, so a value can be read by column name or by index whether or not the level
    ''' declares a column for it.
    ''' </summary>
    Public Class GridItem
        Private _values As Object()
        Private _names As String()
        Private _level As Integer
        Private _dataItem As Object
        Private _childItems As New GridItemCollection
        Private _expanded As Boolean
        Friend Key As String

        Public Sub New(ByVal values As Object(), ByVal names As String(), ByVal level As Integer, ByVal dataItem As Object)
            _values = values
            _names = names
            _level = level
            _dataItem = dataItem
        End Sub

        ''' <summary>
        ''' A String key is a column name (any case), an Integer key a column index. An unknown
        ''' name gives Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As Object) As Object
            Get
                If TypeOf key Is String Then
                    Dim i As Integer = IndexOfName(CStr(key))
                    If i < 0 Then Return Nothing
                    Return _values(i)
                End If
                Return _values(CInt(key))
            End Get
        End Property

        Friend ReadOnly Property ValueCount() As Integer
            Get
                Return _values.Length
            End Get
        End Property

        Friend Function IndexOfName(ByVal name As String) As Integer
            For i As Integer = 0 To _names.Length - 1
                If String.Compare(_names(i), name, StringComparison.OrdinalIgnoreCase) = 0 Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Depth of the item: 0 for the top level.
        ''' </summary>
        Public ReadOnly Property Level() As Integer
            Get
                Return _level
            End Get
        End Property

        Public ReadOnly Property DataItem() As Object
            Get
                Return _dataItem
            End Get
        End Property

        Public ReadOnly Property ChildItems() As GridItemCollection
            Get
                Return _childItems
            End Get
        End Property

        Public Property Expanded() As Boolean
            Get
                Return _expanded
            End Get
            Set(ByVal Value As Boolean)
                _expanded = Value
            End Set
        End Property
    End Class
End Namespace
