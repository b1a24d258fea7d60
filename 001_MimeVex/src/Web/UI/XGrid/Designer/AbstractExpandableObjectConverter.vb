Imports System.ComponentModel

Namespace Web.UI.XGrid.Designer
    ''' <summary>
    ''' Expandable converter for an abstract property type: offers the concrete classes a
    ''' subclass names as the standard values, and creates the chosen one.
    ''' </summary>
    Public MustInherit Class AbstractExpandableObjectConverter
        Inherits ExpandableObjectConverter

        ''' <summary>
        ''' Per converter instance. It is filled lazily through SupportedTypes, and the order of
        ''' adds is kept.
        ''' </summary>
        Private _types As New ArrayList

        ''' <summary>
        ''' Implementations call AddSupportedType for each concrete class to offer.
        ''' </summary>
        Protected MustOverride Sub SpecifyConcreteClasses(ByVal context As ITypeDescriptorContext)

        Protected Sub AddSupportedType(ByVal type As Type)
            ' Duplicates are ignored, so each type appears once, at the position of its first add.
            If Not _types.Contains(type) Then _types.Add(type)
        End Sub

        Private Function SupportedTypes(ByVal context As ITypeDescriptorContext) As ArrayList
            ' Only an empty list triggers the subclass. If the subclass adds nothing, it is asked
            ' again on every later call.
            If _types.Count = 0 Then SpecifyConcreteClasses(context)
            Return _types
        End Function

        ''' <summary>
        ''' Together with the exclusive flag below, the property grid shows a drop-down and accepts
        ''' only the listed values.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Each call creates one fresh instance per supported type. The True argument lets
        ''' Activator use non-public parameterless constructors.
        ''' </summary>
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim values As New ArrayList
            For Each t As Type In SupportedTypes(context)
                values.Add(Activator.CreateInstance(t, True))
            Next
            Return New StandardValuesCollection(values)
        End Function

        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            ' Strings are accepted because ConvertTo writes a type name and ConvertFrom reads it
            ' back.
            Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        ''' <summary>
        ''' A type name picked in the list becomes a new instance of that type.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
            ' A string matches a type by short Name or by FullName, and the first match in list
            ' order wins. For example, two types both named "TextEditor" in different namespaces
            ' resolve by short name to the one added first.
            If TypeOf value Is String Then
                For Each t As Type In SupportedTypes(context)
                    If t.Name = CStr(value) OrElse t.FullName = CStr(value) Then
                        Return Activator.CreateInstance(t, True)
                    End If
                Next
            End If
            ' Unmatched strings and non-strings fall to the base, which for TypeConverter throws
            ' NotSupportedException.
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso value IsNot Nothing Then
                ' Writes the short type name, which the Name test in ConvertFrom matches back. A
                ' Nothing value goes to the base instead.
                Return value.GetType().Name
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        ''' <summary>
        ''' Creates the supported type whose name is given as "Type" in the values, if any.
        ''' </summary>
        Public Overrides Function CreateInstance(ByVal context As ITypeDescriptorContext, ByVal propertyValues As IDictionary) As Object
            ' Only the "Type" entry is used, and it goes through ConvertFrom with no culture. Any
            ' other property values are ignored, and without that key the result is Nothing.
            If propertyValues IsNot Nothing AndAlso propertyValues.Contains("Type") Then
                Return ConvertFrom(context, Nothing, propertyValues("Type"))
            End If
            Return Nothing
        End Function
    End Class
End Namespace
