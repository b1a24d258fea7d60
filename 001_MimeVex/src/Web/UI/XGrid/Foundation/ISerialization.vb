' Serializer contracts: each ISerializer holds an id, an XmlNode and its factory, and a factory
' creates a Serializer from a tag name, an optional node and id, and exposes a registry.
Imports System.Xml

Namespace Web.UI.XGrid.Foundation
  Friend Interface ISerializer
    Property Factory() As ISerializerFactory
    Property XmlNode() As XmlNode
    Property Id() As String
  End Interface

  Public Interface ISerializerFactory
    Function Create(ByVal XmlTagName As String) As Serializer
    Function Create(ByVal XmlTagName As String, ByVal ObjectXmlNode As XmlNode) As Serializer
    Function Create(ByVal XmlTagName As String, ByVal ObjectXmlNode As XmlNode, ByVal Id As String) As Serializer
    ReadOnly Property Registry() As SerializerRegistry
  End Interface
End Namespace
