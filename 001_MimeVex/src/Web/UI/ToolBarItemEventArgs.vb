' Defines event argument types for toolbar items: one carrying the item, and one for data binding
' carrying the item and its data object.
Imports System.ComponentModel

Namespace Web.UI

Public Class ToolBarItemEventArgs
    Inherits System.EventArgs

    Public Item As ToolBarItem

    Public Sub New(ByVal item As ToolBarItem)
        Me.Item = item
    End Sub
End Class

<ToolboxItem(False)> _
Public Class ToolBarItemDataBoundEventArgs
    Inherits System.EventArgs

    Public Item As ToolBarItem
    Public DataItem As Object

    Public Sub New()

    End Sub
End Class

End Namespace
