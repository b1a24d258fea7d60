Imports System.Xml

Namespace Web.UI
    ''' <summary>
    ''' One value of a condition, read from a &lt;value&gt; element: its name attribute and its text.
    ''' </summary>
    <Serializable()> _
    Public Class SqlWhereBuilderValue
        ''' <summary>
        ''' The name stays Nothing when the element has no name attribute.
        ''' </summary>
        Private _name, _value As String

        Public Sub New(ByVal node As XmlNode)
            ' The attribute is optional, but the text content is read either way, so an empty
            ' element gives an empty Value.
            If Not node.Attributes("name") Is Nothing Then
                _name = node.Attributes("name").Value
            End If
            _value = node.InnerText
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As SqlWhereBuilderValue = TryCast(obj, SqlWhereBuilderValue)
            ' VB string comparison treats Nothing and "" as equal, so a value with no name equals
            ' one with an empty name.
            Return Not other Is Nothing AndAlso other._name = _name AndAlso other._value = _value
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Concatenating with & also turns Nothing into "", which matches Equals. The NUL
            ' separator keeps pairs apart, so ("a","bc") and ("ab","c") hash different strings.
            Return (_name & ChrW(0) & _value).GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' A value-entry panel, known by its element Id.
    ''' </summary>
    <Serializable()> _
    Public Class SqlWhereBuilderValueEntryDiv
        Private _id As String

        Public Property Id() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property
    End Class
End Namespace
