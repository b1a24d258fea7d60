Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' An item of a client toolbar: its properties (sent to the client) and HTML attributes.
    ''' </summary>
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class ToolBarItem
        Private _properties As New Hashtable
        Private _attributes As New AttributeCollection(New StateBag(True))

        Public ReadOnly Property Properties() As Hashtable
            Get
                Return _properties
            End Get
        End Property

        Public ReadOnly Property Attributes() As AttributeCollection
            Get
                Return _attributes
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The items of a toolbar, in order.
    ''' </summary>
    Public Class ToolBarItemCollection
        Inherits CollectionBase

        Private _owner As Control

        Public Sub New(ByVal owner As Control)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolBarItem
            Get
                Return CType(List(index), ToolBarItem)
            End Get
        End Property

        Public Function Add(ByVal item As ToolBarItem) As Integer
            Return List.Add(item)
        End Function
    End Class
End Namespace
