' DataboundEditor subclass that adds no members of its own. Its parameterless constructor fetches
' this type's profile from GridRegistry.Registrants. Its XmlNode constructor hands an existing
' node to the base.
Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Components.Grid.Api
Imports System.Xml
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Web.UI.Design
Imports System.Web.UI
Imports System.Web
Imports System.IO
Imports CodeStream = System.IO.MemoryStream

Namespace Web.UI.XGrid.Components.Grid
    Public Class ListboxEditor
        Inherits DataboundEditor
        Public Sub New()
            MyBase.New(GridRegistry.Registrants(GetType(ListboxEditor)))
        End Sub
        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
    End Class
End Namespace
