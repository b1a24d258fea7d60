Namespace Web.UI.XGrid.Foundation
    ''' <summary>
    ''' Walks the items of a CollectionSerializer whose element name matches a tag ("*" = all).
    ''' </summary>
    Public Class SerializerEnumerator
        Implements IEnumerator

        ''' <summary>
        ''' _index counts all child nodes of the collection's XML node, not only matching elements.
        ''' It is -1 before the first MoveNext.
        ''' </summary>
        Private _collection As CollectionSerializer
        Private _tag As String
        Private _index As Integer = -1

        Public Sub New(ByVal collection As CollectionSerializer, ByVal tagName As String)
            _collection = collection
            _tag = tagName
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Passes getItem the same child-node index that MoveNext stopped at.
                Return _collection.getItem(_index)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The child list is read again on every call rather than captured when the enumerator
            ' is built.
            Dim nodes As System.Xml.XmlNodeList = _collection.XmlNode.ChildNodes
            Do
                ' Skips text, comments and elements whose qualified Name differs, so the tag must
                ' include its prefix. Example: children [text, ntb:a, comment, ntb:b] with tag
                ' "ntb:b" step through indexes 0, 1 and 2 and stop at 3 with True.
                _index += 1
                ' Once past the end, each further call increments again and still returns False.
                If _index >= nodes.Count Then Return False
                If nodes(_index).NodeType = System.Xml.XmlNodeType.Element AndAlso (_tag = "*" OrElse nodes(_index).Name = _tag) Then
                    Return True
                End If
            Loop
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Back to the position before the first node, so MoveNext starts again at index 0.
            _index = -1
        End Sub
    End Class

    ''' <summary>
    ''' Creates serializers for the tags of a registry by calling the registered class's
    ''' (XmlNode[, id]) or parameterless constructor.
    ''' </summary>
    Public MustInherit Class RegistrySerializerFactory
        Implements ISerializerFactory

        ''' <summary>
        ''' Subclasses supply the registry that FindProfile searches by default.
        ''' </summary>
        Public MustOverride ReadOnly Property Registry() As SerializerRegistry Implements ISerializerFactory.Registry

        ''' <summary>
        ''' The profile for a tag; a registry may hand on to another one.
        ''' </summary>
        Protected Overridable Function FindProfile(ByVal xmlTagName As String) As SerializerProfile
            Return Registry(xmlTagName)
        End Function

        Private Function GetProfile(ByVal xmlTagName As String) As SerializerProfile
            Dim profile As SerializerProfile = FindProfile(xmlTagName)
            ' A missing profile and a profile without a class both raise ArgumentException, so
            ' every Create overload fails before any construction is attempted.
            If profile Is Nothing OrElse profile.Type Is Nothing Then
                Throw New ArgumentException("No class is registered for the tag '" & xmlTagName & "'.", "XmlTagName")
            End If
            Return profile
        End Function

        Public Function Create(ByVal XmlTagName As String) As Serializer Implements ISerializerFactory.Create
            ' Uses the parameterless constructor; True permits a non-public one.
            Return CType(Activator.CreateInstance(GetProfile(XmlTagName).Type, True), Serializer)
        End Function

        Public Function Create(ByVal XmlTagName As String, ByVal ObjectXmlNode As System.Xml.XmlNode) As Serializer Implements ISerializerFactory.Create
            ' Calls the class's single-argument constructor with the XML node.
            Return Construct(GetProfile(XmlTagName).Type, New Object() {ObjectXmlNode})
        End Function

        Public Function Create(ByVal XmlTagName As String, ByVal ObjectXmlNode As System.Xml.XmlNode, ByVal Id As String) As Serializer Implements ISerializerFactory.Create
            Dim type As Type = GetProfile(XmlTagName).Type
            Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic
            ' The (XmlNode, String) constructor is used only when the class declares one, public
            ' or not. Otherwise the node-only constructor runs and Id is dropped.
            If type.GetConstructor(flags, Nothing, New Type() {GetType(System.Xml.XmlNode), GetType(String)}, Nothing) IsNot Nothing Then
                Return Construct(type, New Object() {ObjectXmlNode, Id})
            End If
            Return Construct(type, New Object() {ObjectXmlNode})
        End Function

        Private Shared Function Construct(ByVal type As Type, ByVal args As Object()) As Serializer
            Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic
            Try
                ' Non-public constructors are allowed. Activator wraps a constructor's exception
                ' in TargetInvocationException, and unwrapping it lets callers see the
                ' constructor's own exception type.
                Return CType(Activator.CreateInstance(type, flags, Nothing, args, Nothing), Serializer)
            Catch ex As System.Reflection.TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function
    End Class
End Namespace
