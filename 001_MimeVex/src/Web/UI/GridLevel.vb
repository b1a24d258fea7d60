Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' One level of a hierarchical grid: the key field that identifies its rows and its columns.
    ''' </summary>
    <ToolboxItem(False), ParseChildren(True)> _
    Public Class GridLevel
        ''' <summary>
        ''' An empty value, the default, makes the Grid key this level's rows by their first value.
        ''' </summary>
        Private _dataKeyField As String = ""
        ''' <summary>
        ''' The Grid writes ColumnIndex and DataType onto these column objects each time it binds
        ''' data at this level.
        ''' </summary>
        Private _columns As New GridColumnCollection

        <DefaultValue("")> _
        Public Property DataKeyField() As String
            Get
                Return _dataKeyField
            End Get
            Set(ByVal Value As String)
                _dataKeyField = Value
            End Set
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As GridColumnCollection
            Get
                Return _columns
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The position in this collection is the row depth it describes; the Grid reuses the last
    ''' level for any deeper rows.
    ''' </summary>
    Public Class GridLevelCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Returns the index at which the level was stored.
        ''' </summary>
        Public Function Add(ByVal level As GridLevel) As Integer
            Return MyBase.List.Add(level)
        End Function

        Default Public Property Item(ByVal index As Integer) As GridLevel
            Get
                ' CollectionBase's List accepts any object, so an entry of another type would make
                ' this CType throw.
                Return CType(MyBase.List(index), GridLevel)
            End Get
            Set(ByVal value As GridLevel)
                MyBase.List(index) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The order of entries is the order in which the Grid shows declared columns.
    ''' </summary>
    Public Class GridColumnCollection
        Inherits CollectionBase

        Public Function Add(ByVal column As GridColumn) As Integer
            Return MyBase.List.Add(column)
        End Function

        Default Public Property Item(ByVal index As Integer) As GridColumn
            Get
                Return CType(MyBase.List(index), GridColumn)
            End Get
            Set(ByVal value As GridColumn)
                MyBase.List(index) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Follows the same typed wrapper pattern over CollectionBase as the level and column
    ''' collections.
    ''' </summary>
    Public Class GridDataConditionCollection
        Inherits CollectionBase

        Public Function Add(ByVal condition As GridDataCondition) As Integer
            Return MyBase.List.Add(condition)
        End Function

        Default Public Property Item(ByVal index As Integer) As GridDataCondition
            Get
                Return CType(MyBase.List(index), GridDataCondition)
            End Get
            Set(ByVal value As GridDataCondition)
                MyBase.List(index) = value
            End Set
        End Property
    End Class
End Namespace
