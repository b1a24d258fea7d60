' Turns a ResourceCollection into a single string and back, recursing into each resource's
' Children. Each resource becomes four fields: name, tooltip, value, and its children serialized
' the same way. Utils.Encoder.UrlEncode encodes these fields, and ConvertFrom reads them back by
' URL-decoding and splitting on "&" at each level. An empty string gives an empty collection, and
' a collection in design mode is shown only as "(Collection)".
Imports System.ComponentModel
Imports System.Collections
Imports System.Globalization
Namespace Web.UI.DayPilot.Serialization
    Public Class ResourceCollectionConverter
        Inherits TypeConverter

        Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return ((sourceType Is GetType(String)) OrElse MyBase.CanConvertFrom(context, sourceType))
        End Function

        Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return ((destinationType Is GetType(String)) OrElse MyBase.CanConvertTo(context, destinationType))
        End Function

        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim s As String = TryCast(value, String)

            If Not s Is Nothing Then
                Select Case s
                    ' An empty string means an empty collection and needs no parsing; input that
                    ' is not a string goes to the base converter.
                    Case ""

                        Return New ResourceCollection()
                    Case Else
                        ' continue
                End Select
            Else
                Return MyBase.ConvertFrom(context, culture, value)
            End If

            ' deserialize the collection

            Dim list As ResourceCollection = New ResourceCollection()

            ' Each "&"-separated part, once decoded, is itself an "&"-separated record of name,
            ' tooltip, value and children.
            Dim parts As String() = s.Split("&"c)
            For Each part As String In parts
                Dim x As String() = Utils.Encoder.UrlDecode(part).Split("&"c)
                Dim resource As Resource = New Resource()
                resource.Name = Utils.Encoder.UrlDecode(x(0))
                resource.ToolTip = Utils.Encoder.UrlDecode(x(1))
                resource.Value = Utils.Encoder.UrlDecode(x(2))
                ' The fourth field is a nested serialized collection, converted by a recursive
                ' call; a resource without children sends an empty string, and the empty-string
                ' case ends the recursion there.
                Dim children As ResourceCollection = CType(ConvertFrom(context, culture, Utils.Encoder.UrlDecode(x(3))), ResourceCollection)
                For Each child As Resource In children
                    resource.Children.Add(child)
                Next
                list.Add(resource)
            Next

            Return list
        End Function

        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

            If destinationType Is Nothing Then
                Throw New ArgumentException("destinationType")
            End If

            Dim c As ResourceCollection = TryCast(value, ResourceCollection)
            If c Is Nothing Then
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If

            ' In design mode the collection is shown as a placeholder instead of being serialized.
            If c.designMode Then
                Return "(Collection)"
            End If

            Dim list As ArrayList = New ArrayList()

            For Each r As Resource In c
                Dim fields As ArrayList = New ArrayList()
                fields.Add(r.Name)
                fields.Add(r.ToolTip)
                fields.Add(r.Value)
                ' handle subnodes here
                If (r.Children IsNot Nothing) Then
                    ' At this point c.designMode is known to be False, so copying it to the
                    ' children makes sure nested levels are serialized in full instead of becoming
                    ' "(Collection)".
                    r.Children.designMode = c.designMode
                    Dim subData As String = CType(ConvertTo(context, culture, r.Children, destinationType), String)
                    fields.Add(subData)
                Else
                    ' A missing Children list still writes an empty fourth field, so every record
                    ' keeps four fields and ConvertFrom can read x(3).
                    fields.Add("")
                End If
                list.Add(Utils.Encoder.UrlEncode(fields))
            Next

            Return Utils.Encoder.UrlEncode(list)
        End Function
    End Class
End Namespace
