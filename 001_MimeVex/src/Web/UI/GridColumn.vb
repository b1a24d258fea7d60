Imports System.ComponentModel

Namespace Web.UI
    ''' <summary>
    ''' A column of a grid level. DataField, HeadingText, Visible and AllowSorting come from the
    ''' markup; ColumnIndex and DataType are set by the Grid each time it binds.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class GridColumn
        Private _dataField As String = ""
        Private _headingText As String = ""
        Private _visible As Boolean = True
        Private _allowSorting As Boolean = True
        Private _columnIndex As Integer = -1
        Private _dataType As Type = GetType(String)

        <DefaultValue("")> _
        Public Property DataField() As String
            Get
                Return _dataField
            End Get
            Set(ByVal Value As String)
                _dataField = Value
            End Set
        End Property

        ''' <summary>
        ''' The header text; the DataField when none is set.
        ''' </summary>
        <DefaultValue("")> _
        Public Property HeadingText() As String
            Get
                Return _headingText
            End Get
            Set(ByVal Value As String)
                _headingText = Value
            End Set
        End Property

        <DefaultValue(True)> _
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal Value As Boolean)
                _visible = Value
            End Set
        End Property

        <DefaultValue(True)> _
        Public Property AllowSorting() As Boolean
            Get
                Return _allowSorting
            End Get
            Set(ByVal Value As Boolean)
                _allowSorting = Value
            End Set
        End Property

        ''' <summary>
        ''' Index of DataField among the values of the items; -1 when the data has no such column.
        ''' </summary>
        <Browsable(False)> _
        Public Property ColumnIndex() As Integer
            Get
                Return _columnIndex
            End Get
            Set(ByVal Value As Integer)
                _columnIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Type of the data column, which decides how GridItemSortComparer orders it.
        ''' </summary>
        <Browsable(False)> _
        Public Property DataType() As Type
            Get
                Return _dataType
            End Get
            Set(ByVal Value As Type)
                _dataType = Value
            End Set
        End Property
    End Class
End Namespace
