' Describes a skin track image by its URL and width. It is filled either by XML serialization
' through the attribute mappings or by FromXml reading a node directly. FromXml assigns through
' the Width property, so negative widths are rejected on both paths.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.SkinManager
    <Serializable()> _
    Friend Class SkinTrack
        Private _imageUrl As String = String.Empty
        Private _width As Unit = Unit.Empty

        <XmlAttribute("imageUrl")> _
        Public Property ImageUrl() As String
            Get
                Return _imageUrl
            End Get
            Set(ByVal value As String)
                _imageUrl = value
            End Set
        End Property

        <XmlAttribute("width")> _
        Public Property Width() As Unit
            Get
                Return _width
            End Get
            Set(ByVal value As Unit)
                ' For example, "-5px" gives a Value of -5 and raises ArgumentException.
                If value.Value < 0 Then
                    Throw New ArgumentException("Width")
                End If
                _width = value
            End Set
        End Property

        ''' <summary>
        ''' Missing attributes keep the defaults, an empty URL and Unit.Empty.
        ''' </summary>
        Public Sub FromXml(ByVal node As XmlNode)
            If node.Attributes("imageUrl") IsNot Nothing Then
                ImageUrl = node.Attributes("imageUrl").Value
            End If
            If node.Attributes("width") IsNot Nothing Then
                Width = New Unit(node.Attributes("width").Value)
            End If
        End Sub
    End Class
End Namespace
