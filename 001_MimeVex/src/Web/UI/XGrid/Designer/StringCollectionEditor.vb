' A design-time collection editor for XGrid string-list properties. New items are created as
' String and start as an empty string, and existing items are read through the base editor
' unchanged.
Namespace Web.UI.XGrid.Designer
''' <summary>
''' 用于XGrid属性的自定义集合编辑器，在添加集合项目时指定默认的文本。
''' </summary>
''' <remarks></remarks>
Public Class StringCollectionEditor
    Inherits System.ComponentModel.Design.CollectionEditor

    Public Sub New(ByVal type As System.Type)
        MyBase.New(type)
    End Sub

    Protected Overrides Function CreateCollectionItemType() As System.Type
        Return GetType(String)
    End Function

    Protected Overrides Function CreateInstance(ByVal itemType As System.Type) As Object
        ' The itemType argument is ignored, since String is the only type this editor offers.
        Return ""
    End Function

    Protected Overrides Function CreateNewItemTypes() As System.Type()
        Dim types() As Type = {GetType(String)}
        Return types
    End Function

    Protected Overrides Function GetItems(ByVal editValue As Object) As Object()
        Return MyBase.GetItems(editValue)
    End Function
End Class
End Namespace
