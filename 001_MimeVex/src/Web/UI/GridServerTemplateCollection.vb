Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    ' This class is a collection of GridServerTemplates that provides a type-safe
    ' method of setting the collection.
    Public Class GridServerTemplateCollection
        Inherits CollectionBase

        ' This method adds a GridServerTemplate to the collection.
        ' Returns the index of the item added to the collection.  
        Public Function Add(ByVal template As GridServerTemplate) As Integer
            ' CollectionBase rejects Nothing here with ArgumentNullException.
            Return MyBase.List.Add(template)
        End Function

        ' This property contains the collection of items.
        Default Public Property Item(ByVal index As Integer) As GridServerTemplate
            Get
                Return CType(MyBase.List(index), GridServerTemplate)
            End Get
            Set(ByVal value As GridServerTemplate)
                ' Only an existing index can be replaced. An index out of range throws instead of
                ' adding a new item.
                MyBase.List(index) = value
            End Set
        End Property

    End Class

End Namespace
