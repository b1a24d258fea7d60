' Converts calendar events to and from a single string of seven '&'-separated, URL-encoded parts:
' start, end, value, text, resource id, tag and an all-day flag. ConvertTo builds that string, and
' ConvertFrom splits and decodes it in the same order. Other types fall back to the base
' TypeConverter.
Imports System.ComponentModel
Imports System.Globalization
Imports MimeVex.Web.UI.DayPilot.Utils

Namespace Web.UI.DayPilot.Serialization
    Public Class EventConverter
        Inherits TypeConverter

        ' Methods
        Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return ((sourceType Is GetType(String)) OrElse MyBase.CanConvertFrom(context, sourceType))
        End Function

        Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return ((destinationType Is GetType(String)) OrElse MyBase.CanConvertTo(context, destinationType))
        End Function

        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim str As String = TryCast(value, String)
            If (str Is Nothing) Then
                Return MyBase.ConvertFrom(context, culture, value)
            End If
            ' Fewer than seven parts makes values(6) throw IndexOutOfRangeException; any extra
            ' parts are ignored.
            Dim values() As String = str.Split(New Char() {"&"c})
            ' Only a decoded flag of exactly "1" means all-day; "0", "true" or any other text
            ' gives False.
            Return New DayPilot.Data.Event(Encoder.UrlDecodeDateTime(values(0)), Encoder.UrlDecodeDateTime(values(1)), Encoder.UrlDecode(values(2)), Encoder.UrlDecode(values(3)), Encoder.UrlDecode(values(4)), Encoder.UrlDecode(values(5)), Encoder.UrlDecode(values(6)) = "1")
        End Function

        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If (destinationType Is Nothing) Then
                Throw New ArgumentException("destinationType")
            End If
            Dim evt As DayPilot.Data.Event = TryCast(value, DayPilot.Data.Event)
            If (evt IsNot Nothing) Then
                ' The flag is written as "1" or "0" to match the test in ConvertFrom.
                Dim displayValue As String = If(evt.AllDay, "1", "0")
                Encoder.UrlEncode(evt.Tag)
                ' Dates use the sortable "s" pattern, and UrlEncode escapes its ':' as %3A and any
                ' '&' inside a part as %26, so splitting on '&' recovers exactly the seven parts.
                Return (Encoder.UrlEncode(evt.Start.ToString("s")) & "&" & Encoder.UrlEncode(evt.End.ToString("s")) & "&" & Encoder.UrlEncode(evt.Value) & "&" & Encoder.UrlEncode(evt.Text) & "&" & Encoder.UrlEncode(evt.ResourceId) & "&" & Encoder.UrlEncode(evt.Tag) & "&" & Encoder.UrlEncode(displayValue))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class
End Namespace
