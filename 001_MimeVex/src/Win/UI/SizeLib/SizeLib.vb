Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing

Namespace Win.UI.SizeLib

	''' <summary>
	''' Supports Windows Forms designer work and resize notification. The converter lets a property
	''' grid expand an SLPropertyItem, labels it by its Property text, and has the designer rebuild
	''' it from a parameterless constructor. SLPointSize holds a minimum and maximum Point and
	''' treats Point.Empty as unset. AfterResizeEventArgs carries horizontal, vertical and font
	''' scale factors for a resize event.
	''' </summary>
	Class SLPropertyItemTypeConverter
		Inherits ExpandableObjectConverter

		Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destType As Type) As Boolean
			' Reporting InstanceDescriptor support is what leads code serialization to call
			' ConvertTo for constructor code instead of giving up on the value.
			If destType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then Return True
			Return MyBase.CanConvertTo(context, destType)
		End Function

		Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As Type) As Object
			' isComplete is False, so the designer writes a parameterless constructor call and
			' then serializes the properties separately.
			If destType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(GetType(SLPropertyItem).GetConstructor(Type.EmptyTypes), Nothing, False)
			If destType Is GetType(String) Then
				Dim item As SLPropertyItem = CType(value, SLPropertyItem)
				' A blank or whitespace-only Property shows as "[None]"; otherwise the name
				' appears in brackets, for example "[Width]".
				If item.Property.Trim = "" Then
					Return "[None]"
				Else
					Return "[" & item.Property & "]"
				End If
			End If
			' Every other destination type falls back to the expandable-object converter's own
			' handling.
			Return MyBase.ConvertTo(context, culture, value, destType)
		End Function
	End Class

	<Serializable(), System.ComponentModel.TypeConverter(GetType(SLPointSizeTypeConverter))> Public Class SLPointSize
		''' <summary>
		''' Both limits start as Point.Empty, so a freshly built instance serializes neither
		''' property.
		''' </summary>
		Dim PMaximum As Point = Point.Empty
		Dim PMinimum As Point = Point.Empty

		Public Sub New()

		End Sub

		Public Sub New(ByVal Minimum As Point, ByVal Maximum As Point)
			PMinimum = Minimum
			PMaximum = Maximum
		End Sub

		''' <summary>
		''' Resetting to Point.Empty also makes ShouldSerializeMaximum return False, so the grid
		''' shows the value as default again.
		''' </summary>
		Public Sub ResetMaximum()
			Maximum = Point.Empty
		End Sub

		Public Sub ResetMinimum()
			Minimum = Point.Empty
		End Sub


		''' <summary>
		''' Point.Empty marks "unset", so a real (0,0) limit is never serialized. The designer finds
		''' these Reset and ShouldSerialize methods by name.
		''' </summary>
		Public Function ShouldSerializeMaximum() As Boolean
			Return PMaximum <> Point.Empty
		End Function

		''' <summary>
		''' Example: a minimum of (0,5) differs from Point.Empty and is written out, while (0,0) is
		''' not.
		''' </summary>
		Public Function ShouldSerializeMinimum() As Boolean
			Return PMinimum <> Point.Empty
		End Function

		<Description("Indicates the maximum size of the Point."), _
		 RefreshProperties(RefreshProperties.Repaint)> _
		  Public Property Maximum() As Point
			Get
				Return PMaximum
			End Get
			Set(ByVal Value As Point)
				PMaximum = Value
			End Set
		End Property


		<Description("Indicates the minimum size of the Point."), _
		 RefreshProperties(RefreshProperties.Repaint)> _
		 Public Property Minimum() As Point
			Get
				Return PMinimum
			End Get
			Set(ByVal Value As Point)
				PMinimum = Value
			End Set
		End Property

	End Class

	Public Class AfterResizeEventArgs
		Inherits EventArgs

		''' <summary>
		''' The three scale fields are stored as given, with no check for zero or negative factors.
		''' </summary>
		Dim PFontScale As Double
		Dim PXScale As Double
		Dim PYScale As Double


		''' <summary>
		''' All scales stay 0 here until they are set.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Arguments come in X, Y, font order, which differs from the order the fields are declared
		''' in.
		''' </summary>
		Public Sub New(ByVal XScale As Double, ByVal YScale As Double, ByVal FontScale As Double)
			PXScale = XScale
			PYScale = YScale
			PFontScale = FontScale
		End Sub

		Public Property FontScale() As Double
			Get
				Return PFontScale
			End Get
			Set(ByVal Value As Double)
				PFontScale = Value
			End Set
		End Property

		Public Property XScale() As Double
			Get
				Return PXScale
			End Get
			Set(ByVal Value As Double)
				PXScale = Value
			End Set
		End Property

		Public Property YScale() As Double
			Get
				Return PYScale
			End Get
			Set(ByVal Value As Double)
				PYScale = Value
			End Set
		End Property

	End Class

End Namespace
