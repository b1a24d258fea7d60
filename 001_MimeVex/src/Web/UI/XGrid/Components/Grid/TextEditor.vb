' An editor component: the parameterless constructor builds from TextEditor's GridRegistry entry,
' and the other wraps an existing XML node.
Imports System.Xml
Imports MimeVex.Web.UI.XGrid
Imports MimeVex.Web.UI.XGrid.Components
Imports MimeVex.Web.UI.XGrid.Components.Grid
Imports MimeVex.Web.UI.XGrid.Components.Model
Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Grid
    Public Class TextEditor
        Inherits Editor
        Public Sub New()
            MyBase.New(GridRegistry.Registrants(GetType(TextEditor)))
        End Sub

        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub

    End Class

End Namespace
