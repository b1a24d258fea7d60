' Converts between pixel strings such as "12px" and Int32 values for designer and markup
' properties. ConvertFrom strips an optional px suffix and passes the digits to the standard Int32
' converter. ConvertTo formats an Int32 through that same converter and appends px, so the two
' directions round-trip.
Imports System.ComponentModel

Namespace Web.UI.Processer
Public Class PixelConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

        If sourceType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function
    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function
    Private Const suffix As String = "px"
    ''' <summary>
    ''' Null and empty input both yield 0 rather than failing, and input that is not a string goes
    ''' to the base converter.
    ''' </summary>
    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal text As Object) As Object
        If text Is Nothing Then
            Return 0
        End If
        If Not (TypeOf text Is String) Then
            Return MyBase.ConvertFrom(context, culture, text)
        End If
        Dim str As String = DirectCast(text, String)
        If str.Length = 0 Then
            Return 0
        End If
        ' Lowercasing first lets the suffix match in any case: "24PX" becomes "24px", then "24",
        ' then the Int32 24.
        str = str.ToLower()
        If (str.EndsWith(suffix)) Then
            str = str.Substring(0, str.Length - suffix.Length)
        End If
        Dim _unitConverter As TypeConverter = TypeDescriptor.GetConverter(GetType(Int32))
        Return DirectCast(_unitConverter.ConvertFromString(context, culture, str), Int32)
    End Function
    Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' The type check runs before the destination check, so a value that is not an Int32 throws
        ' even when the target is not String.
        If Not (value Is Nothing) Then
           If Not TypeOf value Is Int32 Then
                Throw New ArgumentException("Invalid Pixel", "value")
            End If
        End If
        If destinationType IsNot GetType(String) Then
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
        ' Null converts to an empty string, while 8 becomes "8px".
        If value Is Nothing Then
            Return String.Empty
        End If
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(GetType(Int32))
        Return converter.ConvertToString(context, culture, value) & "px"

    End Function
End Class
End Namespace
