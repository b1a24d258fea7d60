' Grid column for date cells whose display mask is stored as the "mask" attribute of its
' underlying element.
Imports System.Xml
Imports System.ComponentModel

Namespace Web.UI.XGrid.Components.Grid
    <DefaultProperty("Label")> _
    Public Class DateColumn
        Inherits MimeVex.Web.UI.XGrid.Components.Grid.Column

        Sub New()
            ' Starts from the registrant GridRegistry holds for DateColumn; the other constructor
            ' wraps an existing XML node.
            MyBase.New( _
                GridRegistry.Registrants( _
                    GetType(DateColumn)))
        End Sub

        Sub New(ByVal node As XmlNode)
            MyBase.New(node)
        End Sub


        <Description("Specifies the mask used to display values in a Date cell.")> _
        Public Property Mask As String
            Get
                Return Me.GetAttribute("mask")
            End Get
            Set(value As String)
                Me.SetAttribute("mask", value)
            End Set
        End Property
    End Class
End Namespace
