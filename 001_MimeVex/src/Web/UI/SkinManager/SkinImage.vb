' Holds an image URL with an optional width and height, filled either by XML serialization or by
' FromXml reading the attributes of an XmlNode. A new instance starts with an empty URL and empty
' units.
Imports System.Web.UI.WebControls
Imports System.Xml

Imports System.Xml.Serialization


Namespace Web.UI.SkinManager


    <System.Serializable()> _
    Friend Class SkinImage
        Private _height As Unit
        Private _url As String
        Private _width As Unit


        Public Sub New()
            _url = String.Empty
            _width = Unit.Empty
            _height = Unit.Empty
        End Sub


        ''' <summary>
        ''' Only attributes that are present overwrite values; missing ones leave what is already
        ''' set. Width and height go through the Unit string constructor, so "120px" gives 120
        ''' pixels, unparsable text throws, and the setter refuses a negative value.
        ''' </summary>
        Public Sub FromXml(ByVal node As XmlNode)
            If Not node.Attributes("url") Is Nothing Then
                Url = node.Attributes("url").Value
            End If

            If node.Attributes("width") IsNot Nothing Then Width = New Unit(node.Attributes("width").Value)
            If node.Attributes("height") IsNot Nothing Then Height = New Unit(node.Attributes("height").Value)
        End Sub

        <XmlElement("height")> _
        Public Property Height() As Unit
            Get
                Return _height
            End Get
            Set(ByVal value As Unit)
                If value.Value < 0 Then Throw New ArgumentException("Width")
                _height = value
            End Set
        End Property

        <XmlAttribute("url")> _
        Public Property Url() As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                _url = value
            End Set
        End Property

        <XmlElement("width")> _
        Public Property Width() As Unit
            Get
                Return _width
            End Get
            Set(ByVal value As Unit)
                ' Zero is accepted; only values below zero throw.
                If value.Value < 0 Then Throw New ArgumentException("Width")
                _width = value
            End Set
        End Property
    End Class
End Namespace
