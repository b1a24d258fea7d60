Imports System.Collections
Imports System.Globalization
Imports System.Web.Script.Serialization

Namespace Web.UI.DayPilot.Json
    ''' <summary>
    ''' A JSON value as posted by the client: an object, an array, a string, a number, a boolean
    ''' or null. Objects are read by member name, arrays by index; a missing member reads as null.
    ''' </summary>
    Friend Class JsonData
        ''' <summary>
        ''' Holds what DeserializeObject produced: a Dictionary(Of String, Object) for an object, an
        ''' Object() for an array, or a string, number, Boolean or Nothing.
        ''' </summary>
        Private value As Object

        Friend Sub New(ByVal json As String)
            ' Invalid JSON makes the serializer throw, and the exception reaches the caller.
            value = New JavaScriptSerializer().DeserializeObject(json)
        End Sub

        ''' <summary>
        ''' Private, so child values are made only through Wrap, with no second parse.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Wraps a value that JavaScriptSerializer has already deserialized.
        ''' </summary>
        Private Shared Function Wrap(ByVal value As Object) As JsonData
            Dim data As New JsonData()
            data.value = value
            Return data
        End Function

        Public ReadOnly Property IsNull() As Boolean
            Get
                Return value Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Counts members for an object and elements for an array; scalars and null give 0.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                If TypeOf value Is IDictionary Then
                    Return DirectCast(value, IDictionary).Count
                End If
                If TypeOf value Is IList Then
                    Return DirectCast(value, IList).Count
                End If
                Return 0
            End Get
        End Property

        Public ReadOnly Property Keys() As ICollection
            Get
                If TypeOf value Is IDictionary Then
                    Return DirectCast(value, IDictionary).Keys
                End If
                ' Non-objects give an empty key list, so a For Each over Keys does nothing.
                Return New String() {}
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As JsonData
            Get
                Dim d As IDictionary = TryCast(value, IDictionary)
                ' A missing key, or a value that is not an object, yields a JsonData holding null
                ' rather than Nothing. Chains like data("a")("b") therefore never hit a null
                ' reference, and IsNull tells at the end.
                If d Is Nothing OrElse Not d.Contains(key) Then
                    Return Wrap(Nothing)
                End If
                Return Wrap(d(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As JsonData
            Get
                Dim l As IList = TryCast(value, IList)
                If l Is Nothing Then
                    ' Unlike the key indexer, this throws when the value is not an array. An index
                    ' out of range throws from the list itself.
                    Throw New InvalidOperationException("The JSON value is not an array.")
                End If
                Return Wrap(l(index))
            End Get
        End Property

        Public Shared Narrowing Operator CType(ByVal data As JsonData) As String
            ' Null or missing values become Nothing. Numbers are formatted invariantly, so 1.5
            ' gives "1.5" on any culture.
            If data Is Nothing OrElse data.value Is Nothing Then
                Return Nothing
            End If
            Return Convert.ToString(data.value, CultureInfo.InvariantCulture)
        End Operator

        Public Shared Narrowing Operator CType(ByVal data As JsonData) As Date
            If TypeOf data.value Is Date Then
                Return DirectCast(data.value, Date)
            End If
            ' A string must be in the sortable "s" pattern, yyyy-MM-ddTHH:mm:ss; a null value
            ' throws here.
            Return Date.ParseExact(CStr(data.value), "s", CultureInfo.InvariantCulture)
        End Operator

        Public Shared Narrowing Operator CType(ByVal data As JsonData) As Boolean
            ' Nothing gives False, "true"/"false" strings parse, and any non-zero number gives
            ' True.
            Return Convert.ToBoolean(data.value, CultureInfo.InvariantCulture)
        End Operator

        Public Shared Narrowing Operator CType(ByVal data As JsonData) As Integer
            ' Nothing gives 0. Fractions round to even, so 2.5 gives 2, and strings parse with the
            ' invariant culture.
            Return Convert.ToInt32(data.value, CultureInfo.InvariantCulture)
        End Operator
    End Class
End Namespace
