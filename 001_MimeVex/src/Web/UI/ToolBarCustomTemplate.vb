' Defines a templated toolbar element and a typed list of such elements. The Template property is
' parsed from inner markup, and its container type is ToolBarTemplateContainer, so bindings inside
' the template see Container as that type.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports MimeVex.Web.UI
Imports MimeVex.Web

Namespace Web.UI

<ToolboxItem(False), DefaultProperty("Template"), _
ParseChildren(True), PersistChildren(False)> _
Public Class ToolBarCustomTemplate
    Inherits System.Web.UI.WebControls.WebControl

    Private _template As ITemplate

    <NotifyParentProperty(True), Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(ToolBarTemplateContainer))> _
    Public Property Template() As ITemplate
        Get
            Return _template
        End Get
        Set(ByVal value As ITemplate)
            _template = value
        End Set
    End Property
End Class


''' <summary>
''' Typed wrapper over CollectionBase's list; the indexer's cast throws InvalidCastException if some
''' other object type reached the list, and Add returns the new element's index.
''' </summary>
Public Class ToolBarCustomTemplateCollection
    Inherits CollectionBase
    Default Public Property Item(ByVal index As Integer) As ToolBarCustomTemplate
        Get
            Return CType(List.Item(index), ToolBarCustomTemplate)
        End Get
        Set(ByVal Value As ToolBarCustomTemplate)
            List.Item(index) = Value
        End Set
    End Property

    Public Function Add(ByVal template As ToolBarCustomTemplate) As Integer
        Return List.Add(template)
    End Function

End Class

End Namespace
