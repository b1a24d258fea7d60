' Editor type that adds a single mask setting, stored under the "mask" key through GetAttribute
' and SetAttribute. A new instance takes its profile from the grid registry; an existing XmlNode
' can be wrapped instead.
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
    Public Class DateEditor
        Inherits Editor
        Public Sub New()
            ' The registry key is fixed to GetType(DateEditor), so a subclass using this
            ' constructor would still get DateEditor's profile.
            MyBase.New(GridRegistry.Registrants(GetType(DateEditor)))
        End Sub
        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
        Public Property Mask() As String
            Get
                Return GetAttribute("mask")
            End Get
            Set(ByVal value As String)
                SetAttribute("mask", value)
            End Set
        End Property
    End Class
End Namespace
