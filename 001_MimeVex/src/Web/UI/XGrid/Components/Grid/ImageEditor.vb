' Editor type with one setting, ImageUrl, stored under the "imageurl" key through GetAttribute and
' SetAttribute. The parameterless constructor looks up this type's profile in
' GridRegistry.Registrants. The XmlNode constructor builds from an existing node instead.
Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Components.Grid.Api
Imports System.Xml
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Web.UI.Design
Imports System.Web.UI
Imports System.Web
Imports System.IO
Imports CodeStream = System.IO.MemoryStream

Namespace Web.UI.XGrid.Components.Grid
    Public Class ImageEditor
        Inherits Editor
        Public Sub New()
            MyBase.New(GridRegistry.Registrants(GetType(ImageEditor)))
        End Sub
        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
        <Description("The resource url for the image")> _
        Public Property ImageUrl() As String
            Get
                ' The stored key is all lowercase, unlike the property name.
                Return GetAttribute("imageurl")
            End Get
            Set(ByVal value As String)
                SetAttribute("imageurl", value)
            End Set
        End Property
    End Class
End Namespace
