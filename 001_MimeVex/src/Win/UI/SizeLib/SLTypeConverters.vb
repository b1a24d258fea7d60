Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Globalization

Namespace Win.UI.SizeLib

    ''' <summary>
    ''' Shows an SLControl as "[ControlName]" and has the designer write New SLControl followed by
    ''' its properties.
    ''' </summary>
    Friend Class SLControlTypeConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destType As Type) As Boolean
            If destType Is GetType(InstanceDescriptor) Then Return True
            Return MyBase.CanConvertTo(context, destType)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destType As Type) As Object
            ' Describes the parameterless constructor with isComplete False, so the serializer
            ' writes New SLControl() and then sets the properties it serializes.
            If destType Is GetType(InstanceDescriptor) Then Return New InstanceDescriptor(GetType(SLControl).GetConstructor(Type.EmptyTypes), Nothing, False)
            If destType Is GetType(String) AndAlso TypeOf value Is SLControl Then
                Dim item As SLControl = CType(value, SLControl)
                ' A control named button1 shows as "[button1]"; an entry with no control shows as
                ' "[None]".
                If item.Control Is Nothing Then Return "[None]"
                Return "[" & item.Control.Name & "]"
            End If
            Return MyBase.ConvertTo(context, culture, value, destType)
        End Function
    End Class

    ''' <summary>
    ''' Converts a class with Minimum and Maximum of ValueType and a New(Minimum, Maximum)
    ''' constructor to and from "min;max", and to an InstanceDescriptor on that constructor.
    ''' Each part is written with the invariant culture, e.g. "10, 20;30, 40" for two Sizes.
    ''' </summary>
    Friend MustInherit Class SLMinMaxTypeConverter
        Inherits ExpandableObjectConverter

        ''' <summary>
        ''' RangeType is the min/max class that is built or read. ValueType is the type of each part
        ''' and of both constructor parameters.
        ''' </summary>
        Protected MustOverride ReadOnly Property RangeType() As Type
        Protected MustOverride ReadOnly Property ValueType() As Type

        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then Return True
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destType As Type) As Boolean
            If destType Is GetType(InstanceDescriptor) Then Return True
            Return MyBase.CanConvertTo(context, destType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then
                ' The input must split on ';' into exactly two parts. Each part is trimmed and
                ' parsed with ValueType's converter under the invariant culture, and the passed
                ' culture is ignored. Any parse or construction failure is swallowed and rethrown
                ' below as ArgumentException.
                Dim Parts As String() = CStr(value).Split(";"c)
                If Parts.Length = 2 Then
                    Try
                        Dim PartConverter As TypeConverter = TypeDescriptor.GetConverter(ValueType)
                        ' Activator picks the constructor by the runtime types of the two parsed
                        ' values, so it needs a New(ValueType, ValueType).
                        Return Activator.CreateInstance(RangeType, _
                            PartConverter.ConvertFromString(Nothing, CultureInfo.InvariantCulture, Parts(0).Trim), _
                            PartConverter.ConvertFromString(Nothing, CultureInfo.InvariantCulture, Parts(1).Trim))
                    Catch
                    End Try
                End If
                Throw New ArgumentException("Cannot convert '" & CStr(value) & "' to type " & RangeType.Name)
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destType As Type) As Object
            ' Minimum and Maximum are read by reflection, by name. A value of another type, or
            ' Nothing, falls through to the base converter.
            If value IsNot Nothing AndAlso RangeType.IsInstanceOfType(value) Then
                Dim Minimum As Object = RangeType.GetProperty("Minimum").GetValue(value, Nothing)
                Dim Maximum As Object = RangeType.GetProperty("Maximum").GetValue(value, Nothing)
                If destType Is GetType(String) Then
                    Dim PartConverter As TypeConverter = TypeDescriptor.GetConverter(ValueType)
                    ' For SLNumericSize with limits 0.5 and 2 this gives "0.5;2", which
                    ' ConvertFrom turns back into the same pair.
                    Return PartConverter.ConvertToString(Nothing, CultureInfo.InvariantCulture, Minimum) & ";" & _
                        PartConverter.ConvertToString(Nothing, CultureInfo.InvariantCulture, Maximum)
                End If
                If destType Is GetType(InstanceDescriptor) Then
                    ' isComplete True: the designer writes the two-argument constructor call with
                    ' both values and sets no properties afterwards.
                    Return New InstanceDescriptor(RangeType.GetConstructor(New Type() {ValueType, ValueType}), New Object() {Minimum, Maximum}, True)
                End If
            End If
            Return MyBase.ConvertTo(context, culture, value, destType)
        End Function
    End Class

    ''' <summary>
    ''' Its parts go through Size's converter, so each part reads as "width, height".
    ''' </summary>
    Friend Class SLSizeSizeTypeConverter
        Inherits SLMinMaxTypeConverter
        Protected Overrides ReadOnly Property RangeType() As Type
            Get
                Return GetType(SLSizeSize)
            End Get
        End Property
        Protected Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(Size)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' With Double parts, "0.5; 2" parses to New SLNumericSize(0.5, 2.0), since the spaces are
    ''' trimmed.
    ''' </summary>
    Friend Class SLNumericSizeTypeConverter
        Inherits SLMinMaxTypeConverter
        Protected Overrides ReadOnly Property RangeType() As Type
            Get
                Return GetType(SLNumericSize)
            End Get
        End Property
        Protected Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(Double)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Its parts go through Point's converter, so each part reads as "x, y".
    ''' </summary>
    Friend Class SLPointSizeTypeConverter
        Inherits SLMinMaxTypeConverter
        Protected Overrides ReadOnly Property RangeType() As Type
            Get
                Return GetType(SLPointSize)
            End Get
        End Property
        Protected Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(Point)
            End Get
        End Property
    End Class

End Namespace
