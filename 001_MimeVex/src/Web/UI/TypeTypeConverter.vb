Imports System.ComponentModel
Imports System.Globalization

Namespace Web.UI
''' <summary>
''' Turns a string holding a type name into the matching Type object.
''' </summary>
Friend Class TypeTypeConverter
Inherits TypeConverter

Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
' Only String sources are claimed here; other source types defer to the base converter.
If sourceType Is GetType(String) Then
Return True
End If

Return MyBase.CanConvertFrom(context, sourceType)
End Function

Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
' A null value yields Nothing, while a non-String value makes the DirectCast below throw
' InvalidCastException.
If value Is Nothing Then
Return Nothing
End If

' Type.GetType returns Nothing when the name cannot be resolved instead of throwing.
Return Type.GetType(DirectCast(value, String))
End Function
End Class
End Namespace
