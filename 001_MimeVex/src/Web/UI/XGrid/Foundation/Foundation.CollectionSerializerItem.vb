Imports System.ComponentModel

Namespace Web.UI.XGrid.Foundation

    ''' <summary>
    ''' Base for wrappers that live as repeated elements under a collection node.
    ''' </summary>
    Public MustInherit Class CollectionSerializerItem
        Inherits Serializer

#Region " Constructors "
        ''' <summary>
        ''' Abstract base for serializer wrappers whose XML node is one of several repeated elements
        ''' under a collection node. Each constructor forwards to Serializer, and the overloads
        ''' without a factory argument pass ComponentModelFactory.GetInstance(). Index reports where
        ''' the wrapped node sits among its parent's children.
        ''' </summary>
        Protected Sub New()
        End Sub

        Friend Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node, MimeVex.Web.UI.XGrid.Components.Model.ComponentModelFactory.GetInstance())
        End Sub

        Protected Sub New(ByVal factory As ISerializerFactory, ByVal profile As SerializerProfile)
            MyBase.New(factory, profile)
        End Sub

        Protected Sub New(ByVal Node As System.Xml.XmlNode, ByVal Factory As ISerializerFactory)
            MyBase.New(Node, Factory)
        End Sub

        ''' <summary>
        ''' Like the node-only overload, but also forwards an Id to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal Node As System.Xml.XmlNode, ByVal Id As String)
            MyBase.New(Node, MimeVex.Web.UI.XGrid.Components.Model.ComponentModelFactory.GetInstance(), Id)
        End Sub

        Protected Sub New(ByVal Node As System.Xml.XmlNode, ByVal Factory As ISerializerFactory, ByVal Id As String)
            MyBase.New(Node, Factory, Id)
        End Sub

        ''' <summary>
        ''' Builds the item from a parent serializer and profile rather than from an existing node.
        ''' </summary>
        Friend Sub New(ByVal ParentInterface As Serializer, ByVal Profile As SerializerProfile, ByVal Id As String, ByVal Factory As ISerializerFactory)
            MyBase.New(ParentInterface, Profile, Id, Factory)
        End Sub
#End Region

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Index() As Integer
            Get
                ' The position counts every child node of the parent, including text and comment
                ' nodes, and compares by reference.
                Dim position As Integer = 0
                ' The node needs a parent here, because ParentNode is Nothing for a detached node.
                For Each sibling As System.Xml.XmlNode In XmlNode.ParentNode.ChildNodes
                    If sibling Is XmlNode Then
                        Return position
                    End If
                    ' With children [comment, A, B], B gets 2, not 1.
                    position += 1
                Next
                ' Reached only when the node is absent from its parent's ChildNodes.
                Return -1
            End Get
        End Property
    End Class

End Namespace
