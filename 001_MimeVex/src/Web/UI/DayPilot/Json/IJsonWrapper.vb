' Internal contract for a JSON value that can act as an array through IList, as an object through
' the ordered and keyed dictionary interfaces, or as a scalar. The Is* properties and GetJsonType
' report which kind it holds, and each Get/Set pair reads or writes one scalar kind.
Imports System.Collections
Imports System.Collections.Specialized
Namespace Web.UI.DayPilot.Json
    Friend Interface IJsonWrapper
        Inherits IList, IOrderedDictionary, IDictionary, ICollection, IEnumerable
        ReadOnly Property IsArray() As Boolean
        ReadOnly Property IsBoolean() As Boolean
        ReadOnly Property IsDouble() As Boolean
        ReadOnly Property IsInt() As Boolean
        ReadOnly Property IsLong() As Boolean
        ReadOnly Property IsObject() As Boolean
        ReadOnly Property IsString() As Boolean
        Function GetBoolean() As Boolean
        Function GetDouble() As Double
        Function GetInt() As Integer
        Function GetJsonType() As JsonType
        Function GetLong() As Long
        Function GetString() As String
        Sub SetBoolean(ByVal val As Boolean)
        Sub SetDouble(ByVal val As Double)
        Sub SetInt(ByVal val As Integer)
        Sub SetJsonType(ByVal type As JsonType)
        Sub SetLong(ByVal val As Long)
        Sub SetString(ByVal val As String)
    End Interface

End Namespace
