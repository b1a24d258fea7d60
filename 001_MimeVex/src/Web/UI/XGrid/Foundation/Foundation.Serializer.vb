' Base class that wraps one XML element and gives typed access to its attributes plus managed
' access to its child elements. Child elements are wrapped on demand by the ISerializerFactory for
' their tag name. The wrappers are cached in objectHash under the tag name, or under the tag name
' plus Id for profiles that have an IdField. The create, get and delete paths update that cache
' and the XML tree together, and reattachChildren points cached wrappers at the matching nodes
' when a subtree is copied into another document. New elements and XPath lookups use the
' XmlNamespace prefix and URI.
Imports System.ComponentModel

Namespace Web.UI.XGrid.Foundation

    Public Class Serializer
        ''' <summary>
        ''' The element this object reads and writes; code goes through the XmlNode property, which
        ''' throws while this field is Nothing.
        ''' </summary>
        Protected _xmlNode As System.Xml.XmlNode
        Protected _factory As ISerializerFactory
        ''' <summary>
        ''' Cache of child wrappers, keyed by tag name or by tag name followed by Id. It must mirror
        ''' the XML, so every add, delete and reload path updates it.
        ''' </summary>
        Protected objectHash As Hashtable = New Hashtable()

#Region " Constructors "
        Public Sub New()
            Me.New(Nothing, New SerializerProfile("tempnode"))
        End Sub

        Protected Sub New(ByVal factory As ISerializerFactory, ByVal profile As SerializerProfile)
            Dim tagName As String = profile.TagName
            ' Strips any prefix so the XmlNamespace prefix is applied instead. For example,
            ' "x:grid" becomes "grid", and a name with no colon gives IndexOf -1, so Substring(0)
            ' keeps it whole.
            tagName = tagName.Substring(tagName.IndexOf(":") + 1)
            ' The element belongs to a fresh document and has no parent until a parent imports it,
            ' for example through AttachChild.
            _xmlNode = New System.Xml.XmlDocument().CreateElement(XmlNamespace.Prefix, tagName, XmlNamespace.Uri)
            Me.Factory = factory
        End Sub

        Protected Sub New(ByVal xml As String, ByVal factory As ISerializerFactory)
            ' _xmlNode is still Nothing at this point, so DeserializeFromXml takes its detached
            ' path and loads the markup into a new document.
            DeserializeFromXml(xml)
            _factory = factory
        End Sub

        Protected Sub New(ByVal xmlNode As System.Xml.XmlNode, ByVal factory As ISerializerFactory)
            Me.XmlNode = xmlNode
            _factory = factory
        End Sub

        Protected Sub New(ByVal XmlNode As System.Xml.XmlNode, ByVal Factory As ISerializerFactory, ByVal Id As String)
            Me.New(XmlNode, Factory)
            Me.Id = Id
        End Sub

        Public Sub New(ByVal ParentInterface As Serializer, ByVal Profile As SerializerProfile, ByVal Id As String, ByVal Factory As ISerializerFactory)
            _factory = Factory
            ' Reuses an existing child element with this Id if there is one; an empty Id matches
            ' the first element with that tag.
            Dim element As System.Xml.XmlNode = ParentInterface.GetElement(Profile.TagName, Id, Profile.IdField)
            If element Is Nothing Then
                element = ParentInterface.XmlNode.OwnerDocument.CreateElement(Profile.TagName)
            End If
            XmlNode = element
            SetAttribute(Profile.IdField, Id)
            ' AppendChild on a node that is already a child of this parent moves it to the end, so
            ' a reused element changes position.
            ParentInterface.XmlNode.AppendChild(element)
        End Sub
#End Region

        Protected Function AddNewSerializer(ByVal XmlTagName As String) As Serializer
            Dim obj As Serializer = CreateSerializer(XmlTagName)
            AddSerializer(obj)
            Return obj
        End Function

        Protected Function AddNewSerializer(ByVal XmlTagName As String, ByVal Id As String) As Serializer
            Dim obj As Serializer = CreateSerializer(XmlTagName, Id)
            AddSerializer(obj)
            Return obj
        End Function

        Protected Overridable Sub AddSerializer(ByVal obj As Serializer)
            Dim profile As SerializerProfile = obj.Factory.Registry(obj.GetType())
            Dim key As String = profile.TagName
            ' Builds the key the same way the GetSerializer overloads do, so a later lookup finds
            ' this entry. Hashtable.Add throws on a duplicate key before the node is appended.
            If profile.IdField IsNot Nothing Then
                key &= obj.Id
            End If
            objectHash.Add(key, obj)
            XmlNode.AppendChild(obj.XmlNode)
        End Sub

        Protected Sub AttachChild(ByVal Child As Serializer)
            ' ImportNode makes a deep copy in this document, and the child is repointed to that
            ' copy. Its cached descendants still reference the old nodes until reattachChildren
            ' below remaps them.
            Child.XmlNode = XmlNode.AppendChild(XmlNode.OwnerDocument.ImportNode(Child.XmlNode, True))
            Child.Factory = _factory
            AddSerializer(Child)
            reattachChildren()
        End Sub

        ''' <summary>
        ''' Builds a renamed deep copy in a separate new document; a caller must import the result
        ''' before appending it to another tree.
        ''' </summary>
        Protected Function CopyElementToName(ByVal element As System.Xml.XmlElement, ByVal tagName As String) As System.Xml.XmlElement
            Dim copy As System.Xml.XmlElement = New System.Xml.XmlDocument().CreateElement(XmlNamespace.Prefix, tagName, XmlNamespace.Uri)
            For i As Integer = 0 To element.Attributes.Count - 1
                copy.SetAttributeNode(CType(copy.OwnerDocument.ImportNode(element.Attributes(i), True), System.Xml.XmlAttribute))
            Next
            For i As Integer = 0 To element.ChildNodes.Count - 1
                copy.AppendChild(copy.OwnerDocument.ImportNode(element.ChildNodes(i), True))
            Next
            Return copy
        End Function

        Protected Function CreateElement(ByVal name As String) As System.Xml.XmlNode
            name = name.Substring(name.IndexOf(":") + 1)
            Return XmlNode.OwnerDocument.CreateElement(XmlNamespace.Prefix, name, XmlNamespace.Uri)
        End Function

        Protected Function CreateSerializer(ByVal XmlTagName As String) As Serializer
            Return _factory.Create(XmlTagName, CreateElement(XmlTagName))
        End Function

        Protected Function CreateSerializer(ByVal XmlTagName As String, ByVal Id As String) As Serializer
            Return _factory.Create(XmlTagName, CreateElement(XmlTagName), Id)
        End Function

        Protected Function CreateSerializer(ByVal XmlNode As System.Xml.XmlNode, ByVal XmlTagName As String) As Serializer
            Return _factory.Create(XmlTagName, XmlNode)
        End Function

        Protected Function CreateSerializer(ByVal XmlNode As System.Xml.XmlNode, ByVal XmlTagName As String, ByVal Id As String) As Serializer
            Return _factory.Create(XmlTagName, XmlNode, Id)
        End Function

        Protected Sub DeleteAbstractSerializerChildren(ByVal AbstractName As String)
            AbstractName = RemoveTagPrefix(AbstractName)
            Dim position As Integer
            Dim idField As String
            Dim children As New ArrayList()
            ' Takes a snapshot of the child nodes first, because removing nodes while enumerating
            ' the live ChildNodes list would disturb the loop.
            For Each node As System.Xml.XmlNode In XmlNode.ChildNodes
                children.Add(node)
            Next
            For Each child As System.Xml.XmlNode In children
                position = child.Name.IndexOf(AbstractName)
                ' A child counts as a match when the first occurrence of AbstractName ends exactly
                ' at the end of its name. For example, "x:column" with "column" gives 2 + 6 = 8,
                ' which equals the name's length.
                If position + AbstractName.Length = child.Name.Length Then
                    idField = Factory.Registry(child.Name).IdField
                    ' Three cases. A profile with no IdField is deleted by tag. An element missing
                    ' its id attribute is removed directly, along with the bare-tag cache key.
                    ' Otherwise the element is deleted by tag and Id.
                    If idField Is Nothing Then
                        DeleteSerializer(child.Name)
                    ElseIf child.Attributes.GetNamedItem(idField) Is Nothing Then
                        objectHash.Remove(child.Name)
                        XmlNode.RemoveChild(child)
                    Else
                        DeleteSerializer(child.Name, child.Attributes.GetNamedItem(idField).Value, idField)
                    End If
                End If
            Next
        End Sub

        Private Sub DeleteSerializer(ByVal XmlTagName As String)
            objectHash.Remove(XmlTagName)
            ' Removes the first element with this tag, matching how GetSerializer picks an element
            ' when no Id is given.
            Dim element As System.Xml.XmlNode = GetElement(XmlTagName)
            element.ParentNode.RemoveChild(element)
        End Sub

        Protected Sub DeleteSerializer(ByVal Id As String, ByVal profile As SerializerProfile)
            DeleteSerializer(profile.TagName, Id, profile.IdField)
        End Sub

        Private Sub DeleteSerializer(ByVal XmlTagName As String, ByVal Id As String, ByVal IdField As String)
            objectHash.Remove(XmlTagName & Id)
            Dim element As System.Xml.XmlNode = GetElement(XmlTagName, Id, IdField)
            element.ParentNode.RemoveChild(element)
        End Sub

        Public Overridable Sub DeserializeFromXml(ByVal xml As String)
            Dim doc As System.Xml.XmlDocument
            Dim parent As System.Xml.XmlNode
            ' When the node is attached, the new markup replaces it under the same parent. The
            ' replacement is appended, so it becomes the parent's last child.
            If _xmlNode IsNot Nothing AndAlso _xmlNode.ParentNode IsNot Nothing Then
                doc = New System.Xml.XmlDocument()
                ' With no resolver, external resources referenced by the loaded markup are not
                ' fetched.
                doc.XmlResolver = Nothing
                doc.LoadXml(xml)
                parent = XmlNode.ParentNode
                parent.RemoveChild(XmlNode)
                XmlNode = parent.OwnerDocument.ImportNode(doc.FirstChild, True)
                parent.AppendChild(XmlNode)
                ' Cached wrappers point into the discarded subtree, so the cache is cleared and
                ' children are rewrapped on their next lookup.
                objectHash.Clear()
                Return
            End If
            Dim newDoc As New System.Xml.XmlDocument()
            newDoc.XmlResolver = Nothing
            newDoc.LoadXml(xml)
            XmlNode = newDoc.FirstChild
            objectHash.Clear()
        End Sub

        Protected Function GetAbstractSerializerChild(ByVal AbstractName As String) As Serializer
            Return GetAbstractSerializerChild(AbstractName, "", "")
        End Function

        Protected Function GetAbstractSerializerChild(ByVal AbstractName As String, ByVal Id As String, ByVal IdField As String) As Serializer
            AbstractName = RemoveTagPrefix(AbstractName)
            Dim position As Integer
            For Each child As System.Xml.XmlNode In XmlNode.ChildNodes
                position = child.Name.IndexOf(AbstractName)
                If position + AbstractName.Length = child.Name.Length Then
                    ' With an empty IdField, the first child with a matching name is returned
                    ' whatever its id.
                    If IdField = "" Then
                        Return GetSerializer(child.Name)
                    End If
                    If child.Attributes.GetNamedItem(IdField) IsNot Nothing AndAlso child.Attributes.GetNamedItem(IdField).Value = Id Then
                        Return GetSerializer(child.Name, child.Attributes.GetNamedItem(IdField).Value, IdField)
                    End If
                End If
            Next
            Return Nothing
        End Function

        Public Function GetArrayListAttribute(ByVal attributeName As String) As IList
            ' Each call returns a new list wrapper over the named attribute.
            Return New ArrayListSerializer(Me, attributeName)
        End Function

        Public Function GetAttribute(ByVal attributeName As String) As String
            Dim attribute As System.Xml.XmlAttribute = CType(XmlNode.Attributes.GetNamedItem(attributeName), System.Xml.XmlAttribute)
            ' Returning Nothing lets callers tell a missing attribute from an empty one;
            ' SetDefaultValue relies on this.
            If attribute Is Nothing Then
                Return Nothing
            End If
            Return attribute.Value
        End Function

        Public Function GetBoolAttribute(ByVal attributeName As String) As Boolean
            Dim value As String = GetAttribute(attributeName)
            ' Convert.ToBoolean returns False for a Nothing string, so a missing attribute reads
            ' as False.
            Return Convert.ToBoolean(value)
        End Function

        Private Function GetElement(ByVal XmlTagName As String) As System.Xml.XmlNode
            Return GetElement(XmlTagName, "", Nothing)
        End Function

        Friend Function GetElement(ByVal id As String, ByVal profile As SerializerProfile) As System.Xml.XmlNode
            Return GetElement(profile.TagName, id, profile.IdField)
        End Function

        Friend Function GetElement(ByVal XmlTagName As String, ByVal Index As Integer) As System.Xml.XmlNode
            Dim xpath As String = XmlTagName
            Dim manager As New System.Xml.XmlNamespaceManager(XmlNode.OwnerDocument.NameTable)
            manager.AddNamespace(XmlNamespace.Prefix, XmlNamespace.Uri)
            ' The tag name is used directly as an XPath relative to this node, with the prefix
            ' registered so prefixed names resolve. An Index past the end makes XmlNodeList return
            ' Nothing.
            Dim nodes As System.Xml.XmlNodeList = XmlNode.SelectNodes(xpath, manager)
            If nodes.Count = 0 Then
                Return Nothing
            End If
            Return nodes(Index)
        End Function

        Private Function GetElement(ByVal XmlTagName As String, ByVal id As String, ByVal idFieldName As String) As System.Xml.XmlNode
            If "" = id Then
                Return GetElement(XmlTagName, 0)
            End If
            Dim manager As New System.Xml.XmlNamespaceManager(XmlNode.OwnerDocument.NameTable)
            manager.AddNamespace(XmlNamespace.Prefix, XmlNamespace.Uri)
            Dim xpath As String
            Dim nodes As System.Xml.XmlNodeList
            ' For example, tag "ntb:col", field "id" and id "a1" build the XPath
            ' ntb:col[@id='a1'].
            xpath = XmlTagName & "[@" & idFieldName & "=" & XPathLiteral(id) & "]"
            nodes = XmlNode.SelectNodes(xpath, manager)
            If nodes.Count = 0 Then
                Return Nothing
            End If
            Return nodes(0)
        End Function

        ''' <summary>
        ''' Chooses the quoting that the value allows. "O'Brien" is wrapped in double quotes, and a
        ''' value holding both quote kinds, such as a'b"c, becomes concat('a',"'",'b"c').
        ''' </summary>
        Private Shared Function XPathLiteral(ByVal value As String) As String
            If value Is Nothing OrElse Not value.Contains("'") Then
                Return "'" & value & "'"
            End If
            If Not value.Contains("""") Then
                Return """" & value & """"
            End If
            Return "concat('" & value.Replace("'", "',""'"",'") & "')"
        End Function

        Public Function GetIntAttribute(ByVal attributeName As String) As Integer
            Dim value As String = GetAttribute(attributeName)
            ' Convert.ToInt32 returns 0 for a Nothing string, so a missing attribute reads as 0;
            ' GetLongAttribute behaves the same way.
            Return Convert.ToInt32(value)
        End Function

        Public Function GetLongAttribute(ByVal attributeName As String) As Long
            Dim value As String = GetAttribute(attributeName)
            Return Convert.ToInt64(value)
        End Function

        Protected Function GetObjectCount(ByVal XmlTagName As String) As Integer
            Dim manager As New System.Xml.XmlNamespaceManager(XmlNode.OwnerDocument.NameTable)
            manager.AddNamespace(XmlNamespace.Prefix, XmlNamespace.Uri)
            Dim nodes As System.Xml.XmlNodeList = XmlNode.SelectNodes(XmlTagName, manager)
            Return nodes.Count
        End Function

        Public Function GetPairsAttribute(ByVal attributeName As String) As IList
            Return New MimeVex.Web.UI.XGrid.Collections.ValuePairs(Me, attributeName)
        End Function

        Friend Function GetSerializer(ByVal profile As SerializerProfile) As Serializer
            Return GetSerializer(profile.TagName)
        End Function

        Protected Function GetSerializer(ByVal XmlTagName As String) As Serializer
            Dim result As Serializer = Nothing
            ' The Hashtable indexer returns Nothing for a missing key, which leads to wrapping the
            ' first matching element and caching it.
            result = CType(objectHash(XmlTagName), Serializer)
            If result Is Nothing Then
                Dim element As System.Xml.XmlNode = GetElement(XmlTagName, 0)
                If element Is Nothing Then
                    Return Nothing
                End If
                result = CreateSerializer(element, XmlTagName)
                objectHash.Add(XmlTagName, result)
            End If
            Return result
        End Function

        Friend Function GetSerializer(ByVal Id As String, ByVal profile As SerializerProfile) As Serializer
            Return GetSerializer(profile.TagName, Id, profile.IdField)
        End Function

        Private Function GetSerializer(ByVal XmlTagName As String, ByVal Id As String, ByVal IdField As String) As Serializer
            Dim result As Serializer = Nothing
            ' The key is the tag name followed by the Id, the same form AddSerializer and
            ' DeleteSerializer use.
            result = CType(objectHash(XmlTagName & Id), Serializer)
            If result Is Nothing Then
                Dim element As System.Xml.XmlNode = GetElement(XmlTagName, Id, IdField)
                If element Is Nothing Then
                    Return Nothing
                End If
                result = CreateSerializer(element, XmlTagName, Id)
                objectHash.Add(XmlTagName & Id, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Used after this node has been replaced by a deep copy. For each cached child, it finds
        ''' the old node's position among its parent's children and takes the node at the same
        ''' position in this node's current children, then recurses. This relies on the copy keeping
        ''' the child order.
        ''' </summary>
        Friend Overridable Sub reattachChildren()
            Dim children As System.Xml.XmlNodeList = XmlNode.ChildNodes
            Dim entry As DictionaryEntry
            Dim child As Serializer
            Dim childNode As System.Xml.XmlNode
            Dim siblings As System.Xml.XmlNodeList
            Dim index As Integer
            For Each entry In objectHash
                child = CType(entry.Value, Serializer)
                childNode = child.XmlNode
                siblings = childNode.ParentNode.ChildNodes
                index = 0
                For Each sibling As System.Xml.XmlNode In siblings
                    If sibling.Equals(childNode) Then
                        child.XmlNode = children(index)
                    End If
                    index += 1
                Next
                child.reattachChildren()
            Next
        End Sub

        Friend Sub RemoveAttribute(ByVal name As String)
            XmlNode.Attributes.Remove(CType(XmlNode.Attributes.GetNamedItem(name), System.Xml.XmlAttribute))
        End Sub

        Protected Function RemoveTagPrefix(ByVal tagName As String) As String
            Dim position As Integer = tagName.IndexOf(":")
            If position <> -1 Then
                Return tagName.Substring(position + 1)
            End If
            Return tagName
        End Function

        Public Function SerializeToXml() As String
            ' OuterXml includes this element's own tag and attributes, not only its content.
            Return XmlNode.OuterXml
        End Function

        Public Sub SetAttribute(ByVal name As String, ByVal value As ArrayListSerializer)
            SetAttribute(name, CObj(value.ToString()))
        End Sub

        Public Sub SetAttribute(ByVal name As String, ByVal value As Boolean)
            ' Writes lower-case "true" or "false", because Boolean.ToString gives "True" or
            ' "False".
            SetAttribute(name, CObj(value.ToString().ToLower()))
        End Sub

        Public Sub SetAttribute(ByVal name As String, ByVal value As ArrayList)
            SetAttribute(name, CObj(ArrayListSerializer.ToString(value)))
        End Sub

        Public Sub SetAttribute(ByVal name As String, ByVal value As Object)
            ' Every overload ends here; the callers' CObj picks this Object overload for a String
            ' instead of the Boolean one.
            CType(XmlNode, System.Xml.XmlElement).SetAttribute(name, value.ToString())
        End Sub

        Friend Sub SetDefaultValue(ByVal name As String, ByVal value As Boolean)
            ' Writes Boolean.ToString as it is, for example "True"; GetBoolAttribute reads either
            ' case.
            SetDefaultValue(name, value.ToString())
        End Sub

        Friend Sub SetDefaultValue(ByVal name As String, ByVal value As Integer)
            SetDefaultValue(name, value.ToString())
        End Sub

        Friend Sub SetDefaultValue(ByVal name As String, ByVal value As String)
            ' A default is written only when the attribute is absent, so an existing empty value
            ' is kept.
            If GetAttribute(name) Is Nothing Then
                SetAttribute(name, CObj(value))
            End If
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Factory() As ISerializerFactory
            Get
                Return _factory
            End Get
            Set(ByVal value As ISerializerFactory)
                _factory = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable Property Id() As String
            Get
                ' The id attribute's name comes from the registry profile for the runtime type, so
                ' each subclass uses its own IdField.
                Dim profile As SerializerProfile = Factory.Registry(Me.GetType())
                Return GetAttribute(profile.IdField)
            End Get
            Set(ByVal value As String)
                Dim profile As SerializerProfile = Factory.Registry(Me.GetType())
                SetAttribute(profile.IdField, CObj(value))
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Property XmlNode() As System.Xml.XmlNode
            Get
                If _xmlNode Is Nothing Then
                    Throw New MemberAccessException("You cannot access this objects members. It is not yet attached to its parent object. If this is a collection item, first add it to the collection.")
                End If
                Return _xmlNode
            End Get
            Set(ByVal value As System.Xml.XmlNode)
                _xmlNode = value
            End Set
        End Property
    End Class

End Namespace
