' Number editor type for the grid, built either from GridRegistry's entry for NumberEditor or from
' an existing XML node.
Imports System.Xml

Namespace Web.UI.XGrid.Components.Grid

    Public Class NumberEditor
        Inherits MimeVex.Web.UI.XGrid.Components.Grid.Editor

        Sub New()
            MyBase.New( _
                GridRegistry.Registrants( _
                    GetType(NumberEditor)))
        End Sub

        Sub New(ByVal node As XmlNode)
            MyBase.New(node)
        End Sub

    End Class

End Namespace
