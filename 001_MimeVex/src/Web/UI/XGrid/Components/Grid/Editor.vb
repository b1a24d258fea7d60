' Abstract base for the grid editors. Both constructors pass the shared GridFactory instance to
' Serializer, so subclasses only choose between a registry profile and an existing XmlNode.
Imports System.Xml
Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Components.Grid.Api
Imports System.Xml.Serialization
Imports CodeStream = System.IO.MemoryStream

Namespace Web.UI.XGrid.Components.Grid
    Public MustInherit Class Editor : Inherits Serializer
        Protected Sub New(ByVal profile As SerializerProfile)
            MyBase.New(GridFactory.GetInstance, profile)
        End Sub
        Protected Sub New(ByVal Node As XmlNode)
            MyBase.New(Node, GridFactory.GetInstance)
        End Sub
    End Class
End Namespace
