Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Windows.Forms

Namespace Web.UI.RichHelpTipControl
    ''' <summary>
    ''' Converts Link to and from "text,url" strings, and to an InstanceDescriptor for designer code
    ''' generation.
    ''' </summary>
    Friend Class LinkConverter
        Inherits TypeConverter
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return destinationType Is GetType(String) OrElse destinationType Is GetType(InstanceDescriptor) OrElse MyBase.CanConvertFrom(context, destinationType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            ' "Home,/default.aspx" gives a link with text "Home" and URL "/default.aspx". In "a,b,c" everything
            ' after the second field is dropped. A string with no comma gives a link with that text
            ' and no URL, and an empty string gives Nothing.
            If TypeOf value Is String Then
                ' Get the string
                Dim stringValue As String = value.ToString()
                ' Split the string based on a specific delimiter
                Dim fields As String() = stringValue.Split(New Char() {","c})
                If fields.Length = 1 AndAlso fields(0).Length = 0 Then
                    Return Nothing
                End If
                ' Return the new Link object with the properties we extracted
                Return New Link(If(fields.Length > 1, fields(1), String.Empty), fields(0))
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            ' The reverse of ConvertFrom. A round trip keeps its fields only when the link text
            ' contains no comma.
            If TypeOf value Is Link AndAlso destinationType Is GetType(String) Then
                ' Create a string from the property values concatenated together with a delimiter 
                Return [String].Concat(DirectCast(value, Link).LinkText, ",", DirectCast(value, Link).LinkUrl)
            End If
            If destinationType Is GetType(InstanceDescriptor) Then
                Dim ci As System.Reflection.MemberInfo = Nothing
                If value IsNot Nothing Then
                    ' Create an InstanceDescriptor based on a constructor
                    Dim itm As Link = DirectCast(value, Link)
                    Dim stringType As Type = GetType([String])
                    ' Looks for a public constructor taking two Strings. The descriptor lets
                    ' generated code call New Link(url, text).
                    ci = GetType(Link).GetConstructor(New Type() {stringType, stringType})

                    Dim Texto As [String] = itm.LinkText
                    Dim Url As [String] = itm.LinkUrl

                    If Not ci Is Nothing Then
                        Return New InstanceDescriptor(ci, New Object() {Url, Texto})
                    End If

                End If
                ' A null value, or a Link with no matching constructor, gives Nothing.
                Return Nothing
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class
End Namespace
