' Defines the base control type for toolbar item content, the naming container that templated
' items are instantiated into, and a typed control collection for that content. The container
' keeps the item it was built for and that item's attributes so template bindings can reach both.
Imports System.Web.UI

Imports System.ComponentModel
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI

Namespace Web.UI

<ToolboxItem(False), ParseChildren(False), PersistChildren(True)> _
Public Class ToolBarItemContent
    Inherits Control

End Class

<ToolboxItem(False)> _
Public Class ToolBarTemplateContainer
    Inherits ToolBarItemContent
    Implements System.Web.UI.INamingContainer


    Private _item As ToolBarItem
    Private _attributes As System.Web.UI.AttributeCollection

    ''' <summary>
    ''' A Nothing item is allowed; then both DataItem and Attributes return Nothing.
    ''' </summary>
    Public Sub New(ByVal item As ToolBarItem)
        Me._item = item
        If Not item Is Nothing Then
            Me._attributes = item.Attributes
        End If
    End Sub

    Public ReadOnly Property DataItem() As ToolBarItem
        Get
            Return Me._item
        End Get
    End Property

    Public ReadOnly Property Attributes() As System.Web.UI.AttributeCollection
        Get
            Return _attributes
        End Get
    End Property
End Class

<Editor("System.Windows.Forms.Design.CollectionEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
Public Class ToolBarItemContentCollection
    Inherits ControlCollection

    ''' <summary>
    ''' The cast throws InvalidCastException if a child of another control type was added through
    ''' the base collection's own methods.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ToolBarItemContent
        Get
            Return CType(MyBase.Item(index), ToolBarItemContent)
        End Get
    End Property

    Public Sub New(ByVal owner As Control)
        MyBase.New(owner)
    End Sub

    Public Overloads Sub Add(ByVal child As ToolBarItemContent)
        MyBase.Add(child)
    End Sub

    Public Overloads Sub AddAt(ByVal index As Integer, _
        ByVal child As ToolBarItemContent)
        MyBase.AddAt(index, child)
    End Sub
End Class

End Namespace
