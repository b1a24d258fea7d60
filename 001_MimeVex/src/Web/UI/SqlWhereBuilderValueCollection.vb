' A typed list of SqlWhereBuilderValue objects that can be loaded from XML and compared by
' content. The On* hooks reject any object whose type is not exactly SqlWhereBuilderValue. Equals
' compares the items in order, GetHashCode combines the item hashes, and the = and <> operators
' build on Equals with null handling.
Namespace Web.UI

<Serializable()> _
Public Class SqlWhereBuilderValueCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As SqlWhereBuilderValue
        Get
            Return CType(List(index), SqlWhereBuilderValue)
        End Get
        Set(ByVal Value As SqlWhereBuilderValue)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As SqlWhereBuilderValue) As Integer
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As SqlWhereBuilderValue) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As SqlWhereBuilderValue)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As SqlWhereBuilderValue)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As SqlWhereBuilderValue) As Boolean
        Return List.Contains(value)
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The check is for the exact type, so an instance of a subclass is rejected as well.
        If Not value.GetType() Is Type.GetType("MimeVex.Web.UI.SqlWhereBuilderValue") Then
            Throw New ArgumentException("value must be of type SqlWhereBuilderValue.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is Type.GetType("MimeVex.Web.UI.SqlWhereBuilderValue") Then
            Throw New ArgumentException("value must be of type SqlWhereBuilderValue.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is Type.GetType("MimeVex.Web.UI.SqlWhereBuilderValue") Then
            Throw New ArgumentException("newValue must be of type SqlWhereBuilderValue.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' OnValidate runs for adds, inserts and sets alike, so this check covers every path that puts
    ''' an object into the list.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is Type.GetType("MimeVex.Web.UI.SqlWhereBuilderValue") Then
            Throw New ArgumentException("value must be of type SqlWhereBuilderValue.")
        End If
    End Sub

    Public Sub DeserializeFromNode(ByVal n As System.Xml.XmlNode)
        ' The collection is cleared first, so loading replaces the contents instead of appending
        ' to them. A node with no child "value" elements leaves the collection empty.
        Clear()
        Dim nodes As System.Xml.XmlNodeList = n.SelectNodes("value")
        For Each node As System.Xml.XmlNode In nodes
            Add(New SqlWhereBuilderValue(node))
        Next
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = True
        Dim other As SqlWhereBuilderValueCollection = TryCast(obj, SqlWhereBuilderValueCollection)
        If Not Object.ReferenceEquals(other, Nothing) Then
            ' Counts are compared first, so the loop below advances both enumerators in step and
            ' neither one runs out early.
            If other.Count <> Count Then
                result = False
            Else
                Dim otherEnumerator As IEnumerator = other.GetEnumerator()
                Dim thisEnumerator As IEnumerator = GetEnumerator()
                While otherEnumerator.MoveNext() AndAlso thisEnumerator.MoveNext()
                    ' Each pair is compared with the item's own Equals, in order, so the same
                    ' values in a different order make the collections unequal.
                    If Not otherEnumerator.Current.Equals(thisEnumerator.Current) Then
                        result = False
                        Exit While
                    End If
                End While
            End If
        Else
            result = False
        End If
        Return result
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = 0
        For Each element As Object In Me
            ' XOR ignores order, so equal collections always get equal hashes. For example, two
            ' items with the same hash cancel each other to 0, and an empty collection hashes to
            ' 0.
            hash = hash Xor element.GetHashCode()
        Next
        Return hash
    End Function

    ''' <summary>
    ''' Two null references are equal. A null left side with a non-null right side is unequal. A
    ''' null right side falls through to Equals, whose TryCast yields Nothing and so returns False.
    ''' </summary>
    Public Shared Operator =(ByVal v1 As SqlWhereBuilderValueCollection, ByVal v2 As SqlWhereBuilderValueCollection) As Boolean
        If Object.ReferenceEquals(v1, Nothing) AndAlso Object.ReferenceEquals(v2, Nothing) Then
            Return True
        End If
        If Object.ReferenceEquals(v1, Nothing) Then
            Return False
        End If
        Return v1.Equals(v2)
    End Operator

    ''' <summary>
    ''' This operator mirrors = case by case and negates the Equals result for non-null operands.
    ''' </summary>
    Public Shared Operator <>(ByVal v1 As SqlWhereBuilderValueCollection, ByVal v2 As SqlWhereBuilderValueCollection) As Boolean
        If Object.ReferenceEquals(v1, Nothing) AndAlso Object.ReferenceEquals(v2, Nothing) Then
            Return False
        End If
        If Object.ReferenceEquals(v1, Nothing) Then
            Return True
        End If
        Return Not v1.Equals(v2)
    End Operator

End Class

End Namespace
