' Grid text-area editor, built either from its registered defaults or from a given XML node.
Imports System.Xml

Namespace Web.UI.XGrid.Components.Grid
    Public Class TextAreaEditor
        Inherits Editor

        Public Sub New()
            MyBase.New(GridRegistry.Registrants(GetType(TextAreaEditor)))
        End Sub

        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
    End Class
End Namespace
