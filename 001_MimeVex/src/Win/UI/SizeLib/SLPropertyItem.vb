' Each item binds one dotted property path on its parent's control and rescales that property by
' an X, Y or font factor, clamping the result to optional minimum and maximum limits.
' InitializeItem resolves the path and stores a baseline value for scale 1. Resize writes baseline
' times scale. RecordLastValue snapshots what is now on the control. CheckChangedValue compares
' the live value with that snapshot and, if something else changed it, rebuilds the baseline by
' dividing by the previous scale. Designer support comes from ShouldSerialize/Reset pairs and a
' converter that reads and writes font limits as "min;max" text.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Win.UI.SizeLib

	''' <summary>
	''' Serializable designer item: only the configuration fields are serialized, while the resolved
	''' descriptor, owner and baseline values are rebuilt by InitializeItem at run time.
	''' </summary>
	<Serializable()> _
	<TypeConverter(GetType(SLPropertyItemTypeConverter))> _
	Public Class SLPropertyItem
		Implements IDisposable

		Public Sub New()

		End Sub

		Public Sub New(ByVal scaleType As ScaleType, ByVal [property] As String, ByVal propertyType As PropertyType)
			PScaleType = scaleType
			PPropertyType = propertyType
			PProperty = [property]
		End Sub

#Region "Properties"

		''' <summary>
		''' The path is dot-separated, and a segment holding "[n]" indexes into the collection
		''' reached by the previous segment; any text before the bracket is not used, so
		''' "Controls.[0].Font" resolves the first child's Font.
		''' </summary>
		<DefaultValue("")> _
		<Editor(GetType(SLPropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		<Description("Indicates the property of the control to be resized.")> _
		<Category("General")> _
		Public Property [Property]() As String
			Get
				Return PProperty
			End Get
			Set(ByVal value As String)
				' Blank text is stored without validation, so a path can always be cleared;
				' validation also runs only once a parent control is attached.
				If value.Trim = String.Empty Then
					PProperty = value
				ElseIf Not Parent Is Nothing Then
					If Not CheckPropertyValid(value) Then
						Throw New ArgumentException("The provided property string is invalid, it can be either a mistake in the string or the type of the property might be incorrect!")
					End If
				End If
				PProperty = value
			End Set
		End Property

		<DefaultValue(PropertyType.Font)> _
		<Description("Indicates the type of the property to be resized.")> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		<Category("General")> _
		Public Property PropertyType() As PropertyType
			Get
				Return PPropertyType
			End Get
			Set(ByVal value As PropertyType)
				' Changing the type clears the path on an attached item, because the old path
				' would fail CheckPropertyValid's type match; clearing goes through the blank
				' branch of the Property setter.
				If PPropertyType <> value AndAlso Not Parent Is Nothing Then
					[Property] = ""
				End If
				PPropertyType = value
			End Set
		End Property

		<DefaultValue(ScaleType.FontScale)> _
		<Description("Indicates the type of scale to be used while resizing the property value.")> _
		<Category("General")> _
		Public Property ScaleType() As ScaleType
			Get
				Return PScaleType
			End Get
			Set(ByVal value As ScaleType)
				PScaleType = value
			End Set
		End Property

		<Description("Indicates the Default Font value if the choosen Font property has a null value.")> _
		<Category("General")> _
		Public Property DefaultFont() As Font
			Get
				Return PDefaultFont
			End Get
			Set(ByVal value As Font)
				PDefaultFont = value
			End Set
		End Property

		<Description("Indicates maximum and minimum size of font.")> _
		<Category("Restriction")> _
		Public Property FontSize() As SLFontSize
			Get
				Return PFontSize
			End Get
			Set(ByVal value As SLFontSize)
				PFontSize = value
			End Set
		End Property

		<Description("Indicates maximum and minimum size of Image.")> _
		<Category("Restriction")> _
		Public Property ImageSize() As SLSizeSize
			Get
				Return PImageSize
			End Get
			Set(ByVal value As SLSizeSize)
				PImageSize = value
			End Set
		End Property

		<Description("Indicates maximum and minimum size of Numeric.")> _
		<Category("Restriction")> _
		Public Property NumericSize() As SLNumericSize
			Get
				Return PNumericSize
			End Get
			Set(ByVal value As SLNumericSize)
				PNumericSize = value
			End Set
		End Property

		<Description("Indicates maximum and minimum size of Point.")> _
		<Category("Restriction")> _
		Public Property PointSize() As SLPointSize
			Get
				Return PPointSize
			End Get
			Set(ByVal value As SLPointSize)
				PPointSize = value
			End Set
		End Property

		<Description("Indicates maximum and minimum size of Size.")> _
		<Category("Restriction")> _
		Public Property SizeSize() As SLSizeSize
			Get
				Return PSizeSize
			End Get
			Set(ByVal value As SLSizeSize)
				PSizeSize = value
			End Set
		End Property

		''' <summary>
		''' The designer calls ShouldSerializeX/ResetX by name; returning False when all four limits
		''' are zero keeps the unused limits out of generated code.
		''' </summary>
		Public Function ShouldSerializeImageSize() As Boolean
			Return Not ((ImageSize.Maximum.Height = 0 AndAlso ImageSize.Maximum.Width = 0) _
				AndAlso (ImageSize.Minimum.Height = 0 AndAlso ImageSize.Minimum.Width = 0))
		End Function

		Public Function ShouldSerializeNumericSize() As Boolean
			Return Not (CDbl(NumericSize.Maximum) = 0.0 AndAlso CDbl(NumericSize.Minimum) = 0.0)
		End Function

		Public Function ShouldSerializeSizeSize() As Boolean
			Return Not ((SizeSize.Maximum.Height = 0 AndAlso SizeSize.Maximum.Width = 0) _
				AndAlso (SizeSize.Minimum.Height = 0 AndAlso SizeSize.Minimum.Width = 0))
		End Function

		Public Function ShouldSerializePointSize() As Boolean
			Return Not ((PointSize.Maximum.X = 0 AndAlso PointSize.Maximum.Y = 0) _
				AndAlso (PointSize.Minimum.X = 0 AndAlso PointSize.Minimum.Y = 0))
		End Function

		Public Function ShouldSerializeDefaultFont() As Boolean
			' Compares against a newly built 8.25-point font, the same value the field starts with
			' and ResetDefaultFont restores.
			Return Not PDefaultFont.Equals(New Font("Microsoft Sans Serif", 8.25F))
		End Function

		Public Function ShouldSerializeFontSize() As Boolean
			Return Not (CSng(FontSize.Maximum) = 0.0 AndAlso CSng(FontSize.Minimum) = 0.0)
		End Function

#End Region

#Region "Hidden Properties"

		''' <summary>
		''' Baseline at scale 1: a cloned Image, a Size, a Point, a boxed number, or a Single font
		''' size in points.
		''' </summary>
		<NonSerialized()> _
		Private MyFirstValue As Object
		''' <summary>
		''' Value read back after the last resize; CheckChangedValue compares the live value with it
		''' to detect outside edits.
		''' </summary>
		<NonSerialized()> _
		Private MyLastValue As Object
		<NonSerialized()> _
		Private MyProperty As System.ComponentModel.PropertyDescriptor
		''' <summary>
		''' Object that owns the final property in the path, passed to every GetValue and SetValue
		''' call on MyProperty.
		''' </summary>
		<NonSerialized()> _
		Private MyPropertyOwner As Object

		''' <summary>
		''' Must be set before InitializeItem, CheckChangedValue, RecordLastValue or Resize run,
		''' since each reads Parent.Control without a null check.
		''' </summary>
		<NonSerialized()> _
		Friend Parent As SLControl

		Protected PDefaultFont As New Font("Microsoft Sans Serif", 8.25!)
		Protected PFontSize As New SLFontSize
		Protected PImageSize As New SLSizeSize
		Protected PNumericSize As New SLNumericSize
		Protected PPointSize As New SLPointSize
		Protected PProperty As String = String.Empty
		Protected PPropertyType As PropertyType
		Protected PScaleType As ScaleType = ScaleType.FontScale
		Protected PSizeSize As New SLSizeSize

#End Region

#Region "Public Methods"

		Public Sub Dispose() Implements IDisposable.Dispose
			' Only image items own a disposable baseline, because InitializeItem and
			' CheckChangedValue store a clone of the control's image.
			If Not MyFirstValue Is Nothing AndAlso PropertyType = SizeLib.PropertyType.Image Then
				CType(MyFirstValue, Image).Dispose()
			End If
		End Sub

		Public Sub ResetImageSize()
			ImageSize = New SLSizeSize
		End Sub

		Public Sub ResetNumericSize()
			NumericSize = New SLNumericSize
		End Sub

		Public Sub ResetPointSize()
			PointSize = New SLPointSize
		End Sub

		Public Sub ResetSizeSize()
			SizeSize = New SLSizeSize
		End Sub

		Public Sub ResetFontSize()
			FontSize = New SLFontSize
		End Sub

		Public Sub ResetDefaultFont()
			DefaultFont = New Font("Microsoft Sans Serif", 8.25!)
		End Sub

#End Region

#Region "Friend Methods"

		''' <summary>
		''' Rebases the baseline when the property was changed outside Resize; for example a Size
		''' edited to 300x200 while the last scales were 1.5 and 2 becomes a baseline of 200x100.
		''' </summary>
		Friend Sub CheckChangedValue(ByVal LastXScale As Double, ByVal LastYScale As Double, ByVal LastFontScale As Double)
			If Not Parent.Control Is Nothing AndAlso Not MyProperty Is Nothing Then
				Dim NewValue As Object = MyProperty.GetValue(MyPropertyOwner)
				If PropertyType = SizeLib.PropertyType.Image Then
					' An image baseline is captured once, when none exists yet; later image
					' replacements do not change it.
					If MyFirstValue Is Nothing _
						AndAlso Not NewValue Is Nothing Then
						MyFirstValue = CType(NewValue, Image).Clone
					End If
				ElseIf Not MyLastValue Is NewValue Then
					Select Case PPropertyType
						Case SizeLib.PropertyType.Size
							If Not NewValue.Equals(MyLastValue) Then
								Dim NewSize As Size = CType(NewValue, Size)
								MyFirstValue = New Size(CInt(NewSize.Width / LastXScale), CInt(NewSize.Height / LastYScale))
							End If

						Case SizeLib.PropertyType.Point
							If Not NewValue.Equals(MyLastValue) Then
								Dim NewPoint As Point = CType(NewValue, Point)
								MyFirstValue = New Point(CInt(NewPoint.X / LastXScale), CInt(NewPoint.Y / LastYScale))
							End If

						Case SizeLib.PropertyType.Font
							' Fonts whose type has this full name are read through their
							' SizeInPoints property instead of being cast to Font.
							If MyProperty.PropertyType.FullName <> "Infragistics.Win.FontData" Then
								If NewValue Is Nothing Then
									' A null font is measured as DefaultFont, matching what Resize
									' uses in the same case.
									NewValue = PDefaultFont
								End If
								If CSng(MyLastValue) <> CType(NewValue, Font).Size Then
									MyFirstValue = CSng(CType(NewValue, Font).Size / LastFontScale)
								End If
							Else
								Dim tmpValue As Object = MyProperty.GetValue(MyPropertyOwner)
								Dim MyProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpValue)("SizeInPoints")
								Dim NewFontSize As Single = CSng(MyProp.GetValue(tmpValue))
								' A SizeInPoints of zero is ignored so an unset size never becomes
								' a zero baseline.
								If CSng(MyLastValue) <> NewFontSize AndAlso NewFontSize <> 0 Then
									MyFirstValue = CSng(NewFontSize / LastFontScale)
								End If
							End If

						Case SizeLib.PropertyType.Numeric
							If Not NewValue.Equals(MyLastValue) Then
								Select Case PScaleType
									Case SizeLib.ScaleType.XScale
										' ChangeType converts back to the property's own numeric
										' type, rounding for integer types.
										MyFirstValue = Convert.ChangeType(CDbl(NewValue) / LastXScale, MyProperty.PropertyType)
									Case SizeLib.ScaleType.YScale
										MyFirstValue = Convert.ChangeType(CDbl(NewValue) / LastYScale, MyProperty.PropertyType)
									Case SizeLib.ScaleType.FontScale
										MyFirstValue = Convert.ChangeType(CDbl(NewValue) / LastFontScale, MyProperty.PropertyType)
								End Select
							End If
					End Select
				End If
			End If
		End Sub

		''' <summary>
		''' Walks the path on the live control the same way InitializeItem does; any exception
		''' during the walk, such as an unknown name or a bad index, makes the path invalid.
		''' </summary>
		Friend Function CheckPropertyValid(ByVal [property] As String) As Boolean
			If Parent Is Nothing Then Return True
			Dim PropList As String() = [property].Split(".".ToCharArray)
			Dim tmpControl As Object = Parent.Control
			Dim MyProp As PropertyDescriptor = Nothing
			Try
				For Each Prop As String In PropList
					If Prop.IndexOf("[") > -1 AndAlso Prop.IndexOf("]") > -1 Then
						' Splitting "[2]" on both brackets gives "", "2", "", so element 1 is
						' always the index text.
						Dim Index As Integer = CInt(Prop.Split("[]".ToCharArray)(1))
						If Not MyProp.PropertyType.GetInterface("ICollection") Is Nothing Then
							' The collection is copied to an ArrayList only so it can be read by
							' position.
							Dim List As New ArrayList(CType(tmpControl, ICollection))
							tmpControl = List(Index)
						ElseIf MyProp.PropertyType.Namespace.IndexOf("Infragistics.") > -1 AndAlso MyProp.PropertyType.Name.IndexOf("Collection") > -1 Then
							' Collection types in that namespace are indexed through the array
							' returned by their "All" property.
							Dim AllProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpControl)("All")
							If Not AllProp Is Nothing Then
								Dim AllItems As Object() = CType(AllProp.GetValue(tmpControl), Object())
								If AllItems.Length >= Index Then tmpControl = AllItems(Index)
							End If
						End If
					Else
						MyProp = System.ComponentModel.TypeDescriptor.GetProperties(tmpControl)(Prop)
						tmpControl = MyProp.GetValue(tmpControl)
					End If
				Next
			Catch ex As Exception
				MyProp = Nothing
			End Try
			' After the walk, the last resolved descriptor's type must match PropertyType; any
			' mismatch falls through to False.
			If Not MyProp Is Nothing Then
				Select Case PPropertyType
					Case SizeLib.PropertyType.Font
						If MyProp.PropertyType Is GetType(Font) OrElse MyProp.PropertyType.FullName = "Infragistics.Win.FontData" Then
							Return True
						End If
					Case SizeLib.PropertyType.Image
						If MyProp.PropertyType Is GetType(Image) Then
							Return True
						End If
					Case SizeLib.PropertyType.Numeric
						' Numeric accepts exactly the eleven built-in integer, floating and
						' Decimal types that ChangeType can produce in Resize.
						If MyProp.PropertyType Is GetType(Byte) OrElse _
							MyProp.PropertyType Is GetType(SByte) OrElse _
							MyProp.PropertyType Is GetType(Short) OrElse _
							MyProp.PropertyType Is GetType(UShort) OrElse _
							MyProp.PropertyType Is GetType(Integer) OrElse _
							MyProp.PropertyType Is GetType(UInteger) OrElse _
							MyProp.PropertyType Is GetType(Long) OrElse _
							MyProp.PropertyType Is GetType(ULong) OrElse _
							MyProp.PropertyType Is GetType(Single) OrElse _
							MyProp.PropertyType Is GetType(Double) OrElse _
							MyProp.PropertyType Is GetType(Decimal) Then
							Return True
						End If
					Case SizeLib.PropertyType.Size
						If MyProp.PropertyType Is GetType(Size) Then
							Return True
						End If
					Case SizeLib.PropertyType.Point
						If MyProp.PropertyType Is GetType(Point) Then
							Return True
						End If
				End Select
			End If
			Return False
		End Function

		''' <summary>
		''' Resolves the path and fills MyProperty, MyPropertyOwner, MyFirstValue and MyLastValue;
		''' every other Friend method does nothing until MyProperty is set here.
		''' </summary>
		Friend Sub InitializeItem()
			Dim PropList As String() = PProperty.Split(".".ToCharArray)
			Dim tmpControl As Object = Parent.Control
			For Each Prop As String In PropList
				' Set before each step, so after the loop it holds the object on which the last
				' named property was read.
				MyPropertyOwner = tmpControl
				If Prop.IndexOf("[") > -1 AndAlso Prop.IndexOf("]") > -1 Then
					Dim Index As Integer = CInt(Prop.Split("[]".ToCharArray)(1))
					If Not MyProperty.PropertyType.GetInterface("ICollection") Is Nothing Then
						Dim List As New ArrayList(CType(tmpControl, ICollection))
						tmpControl = List(Index)
					ElseIf MyProperty.PropertyType.Namespace.IndexOf("Infragistics.") > -1 AndAlso MyProperty.PropertyType.Name.IndexOf("Collection") > -1 Then
						Dim AllProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpControl)("All")
						If Not AllProp Is Nothing Then
							Dim AllItems As Object() = CType(AllProp.GetValue(tmpControl), Object())
							If AllItems.Length >= Index Then tmpControl = AllItems(Index)
						End If
					End If
				Else
					MyProperty = System.ComponentModel.TypeDescriptor.GetProperties(tmpControl)(Prop)
					tmpControl = MyProperty.GetValue(tmpControl)
				End If
			Next
			If PropertyType = SizeLib.PropertyType.Image Then
				If Not tmpControl Is Nothing Then
					' The image is cloned so the baseline survives after Resize replaces the
					' control's image with scaled copies.
					MyFirstValue = CType(tmpControl, Image).Clone
				End If
			Else
				Select Case PropertyType
					Case SizeLib.PropertyType.Font
						If Not tmpControl Is Nothing Then
							If MyProperty.PropertyType.FullName = "Infragistics.Win.FontData" Then
								Dim MyProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpControl)("SizeInPoints")
								MyFirstValue = CSng(MyProp.GetValue(tmpControl))
								' A zero point size falls back to the font size of a newly created
								' Control, which is the system default font size.
								If CSng(MyFirstValue) = 0.0! Then
									Dim WinControl As New Control
									MyFirstValue = WinControl.Font.Size
									WinControl.Dispose()
								End If
							Else
								' Ordinary fonts start with 0.1 as both baseline and last value;
								' because that differs from the control's real size, the next
								' CheckChangedValue replaces the baseline with the real size
								' divided by the last font scale.
								MyFirstValue = 0.1F
							End If
							MyLastValue = MyFirstValue
						Else
							' With no font set, the baseline is DefaultFont's size.
							MyFirstValue = PDefaultFont.Size
							MyLastValue = MyFirstValue
						End If
					Case Else
						MyFirstValue = tmpControl
						MyLastValue = tmpControl
				End Select
			End If
		End Sub

		''' <summary>
		''' Stores the current value as the comparison point for the next CheckChangedValue; images
		''' are skipped because their change check only looks for a missing baseline.
		''' </summary>
		Friend Sub RecordLastValue()
			If Not Parent.Control Is Nothing AndAlso Not MyProperty Is Nothing Then
				If Not Me.PropertyType = SizeLib.PropertyType.Image Then
					Dim tmpValue As Object = MyProperty.GetValue(MyPropertyOwner)
					Select Case PPropertyType
						Case SizeLib.PropertyType.Font
							If MyProperty.PropertyType.FullName <> "Infragistics.Win.FontData" Then
								MyLastValue = CType(tmpValue, Font).Size
							Else
								Dim MyProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpValue)("SizeInPoints")
								MyLastValue = MyProp.GetValue(tmpValue)
							End If
						Case SizeLib.PropertyType.Numeric, SizeLib.PropertyType.Size, SizeLib.PropertyType.Point
							MyLastValue = tmpValue
					End Select
				End If
			End If
		End Sub

		''' <summary>
		''' Always scales from the baseline rather than the current value, so repeated calls do not
		''' compound rounding or, for images, resampling loss.
		''' </summary>
		Friend Sub Resize(ByVal XScale As Double, ByVal YScale As Double, ByVal FontScale As Double)
			If Not Parent.Control Is Nothing AndAlso Not MyProperty Is Nothing Then
				If Me.PropertyType = SizeLib.PropertyType.Image Then
					If Not MyFirstValue Is Nothing Then
						Dim tmpImage As Image = CType(MyFirstValue, Image)
						' Example: a 40x20 image with scales 1.5 and 0.5 becomes 60x10; a
						' Maximum.Width of 50 then makes it 50x10.
						Dim NewSize As New Size(CInt(tmpImage.Width * XScale), CInt(tmpImage.Height * YScale))
						If PImageSize.Maximum.Width > 0 AndAlso NewSize.Width > PImageSize.Maximum.Width Then
							NewSize.Width = PImageSize.Maximum.Width
						ElseIf PImageSize.Minimum.Width > 0 AndAlso NewSize.Width < PImageSize.Minimum.Width Then
							NewSize.Width = PImageSize.Minimum.Width
						End If
						If PImageSize.Maximum.Height > 0 AndAlso NewSize.Height > PImageSize.Maximum.Height Then
							NewSize.Height = PImageSize.Maximum.Height
						ElseIf PImageSize.Minimum.Height > 0 AndAlso NewSize.Height < PImageSize.Minimum.Height Then
							NewSize.Height = PImageSize.Minimum.Height
						End If
						' Bitmap needs positive dimensions, so a size rounded to zero leaves the
						' current image in place.
						If NewSize.Width = 0 OrElse NewSize.Height = 0 Then Exit Sub
						Dim ModifiedImage As New Bitmap(NewSize.Width, NewSize.Height)
						Dim g As Graphics = Graphics.FromImage(ModifiedImage)
						' Draws the whole baseline image stretched into the new rectangle.
						g.DrawImage(tmpImage, New Rectangle(Point.Empty, NewSize), 0, 0, tmpImage.Width, tmpImage.Height, GraphicsUnit.Pixel)
						MyProperty.SetValue(MyPropertyOwner, ModifiedImage)
						g.Dispose()
					End If
				Else
					Dim tmpValue As Object = MyProperty.GetValue(MyPropertyOwner)
					Select Case PPropertyType
						Case SizeLib.PropertyType.Font
							If MyProperty.PropertyType.FullName <> "Infragistics.Win.FontData" Then
								Dim tmpFont As Font = Nothing
								If tmpValue Is Nothing Then
									tmpFont = PDefaultFont
								Else
									tmpFont = CType(tmpValue, Font)
								End If
								' Example: baseline 8.25 at FontScale 2 gives 16.5; with Maximum
								' 12 the font is set to 12, and with Maximum 0 and Minimum 10 a
								' result of 8 becomes 10.
								Dim NewSize As Double = FontScale * CSng(MyFirstValue)
								' Limits are considered only when at least one of them is
								' positive, and a limit of 0 is not applied.
								If PFontSize.Maximum > 0 OrElse PFontSize.Minimum > 0 Then
									If NewSize > PFontSize.Maximum OrElse NewSize < PFontSize.Minimum Then
										If PFontSize.Maximum > 0 AndAlso NewSize > PFontSize.Maximum Then
											MyProperty.SetValue(MyPropertyOwner, New Font(tmpFont.FontFamily, CSng(PFontSize.Maximum), tmpFont.Style))
											Exit Sub
										ElseIf NewSize < PFontSize.Minimum Then
											MyProperty.SetValue(MyPropertyOwner, New Font(tmpFont.FontFamily, CSng(PFontSize.Minimum), tmpFont.Style))
											Exit Sub
										End If
									End If
								End If
								MyProperty.SetValue(MyPropertyOwner, New Font(tmpFont.FontFamily, CSng(NewSize), tmpFont.Style))
							Else
								' This font type is changed in place through its SizeInPoints
								' property instead of being replaced with a new Font.
								Dim MyProp As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(tmpValue)("SizeInPoints")
								Dim NewSize As Double = FontScale * CSng(MyFirstValue)
								If PFontSize.Maximum > 0 OrElse PFontSize.Minimum > 0 Then
									If PFontSize.Maximum > 0 AndAlso NewSize > PFontSize.Maximum Then
										MyProp.SetValue(tmpValue, PFontSize.Maximum)
									ElseIf NewSize < PFontSize.Minimum Then
										MyProp.SetValue(tmpValue, PFontSize.Minimum)
									Else
										MyProp.SetValue(tmpValue, CSng(NewSize))
									End If
								Else
									MyProp.SetValue(tmpValue, CSng(NewSize))
								End If
							End If
						Case SizeLib.PropertyType.Numeric
							Dim NewValue As Object = Nothing
							Select Case PScaleType
								Case SizeLib.ScaleType.XScale
									' Example: an Integer baseline of 10 at scale 1.25 gives 12.5,
									' which ChangeType rounds to even, giving 12.
									NewValue = Convert.ChangeType(XScale * CDbl(MyFirstValue), MyProperty.PropertyType)
								Case SizeLib.ScaleType.YScale
									NewValue = Convert.ChangeType(YScale * CDbl(MyFirstValue), MyProperty.PropertyType)
								Case SizeLib.ScaleType.FontScale
									NewValue = Convert.ChangeType(FontScale * CDbl(MyFirstValue), MyProperty.PropertyType)
							End Select
							' A limit of zero is not applied; clamping compares the value after
							' conversion and converts the limit to the property's type.
							If PNumericSize.Maximum > 0 AndAlso CDbl(NewValue) > PNumericSize.Maximum Then
								NewValue = Convert.ChangeType(PNumericSize.Maximum, MyProperty.PropertyType)
							ElseIf PNumericSize.Minimum > 0 AndAlso CDbl(NewValue) < PNumericSize.Minimum Then
								NewValue = Convert.ChangeType(PNumericSize.Minimum, MyProperty.PropertyType)
							End If
							MyProperty.SetValue(MyPropertyOwner, NewValue)
						Case SizeLib.PropertyType.Image
							' Never reached for images, which are handled by the branch above.
							Exit Sub
						Case SizeLib.PropertyType.Size
							Dim OldSize As Size = CType(MyFirstValue, Size)
							' CInt rounds half to even, so a width of 5 at scale 1.5 (7.5) becomes
							' 8.
							Dim NewSize As New Size(CInt(OldSize.Width * XScale), CInt(OldSize.Height * YScale))
							If PSizeSize.Maximum.Width > 0 AndAlso NewSize.Width > PSizeSize.Maximum.Width Then
								NewSize.Width = PSizeSize.Maximum.Width
							ElseIf PSizeSize.Minimum.Width > 0 AndAlso NewSize.Width < PSizeSize.Minimum.Width Then
								NewSize.Width = PSizeSize.Minimum.Width
							End If
							If PSizeSize.Maximum.Height > 0 AndAlso NewSize.Height > PSizeSize.Maximum.Height Then
								NewSize.Height = PSizeSize.Maximum.Height
							ElseIf PSizeSize.Minimum.Height > 0 AndAlso NewSize.Height < PSizeSize.Minimum.Height Then
								NewSize.Height = PSizeSize.Minimum.Height
							End If
							MyProperty.SetValue(MyPropertyOwner, NewSize)
						Case SizeLib.PropertyType.Point
							Dim OldLoc As Point = CType(MyFirstValue, Point)
							' Point coordinates use the X and Y scales just as Size does, and the
							' same zero-means-no-limit clamping follows.
							Dim NewPos As New Point(CInt(OldLoc.X * XScale), CInt(OldLoc.Y * YScale))
							If PPointSize.Maximum.X > 0 AndAlso NewPos.X > PPointSize.Maximum.X Then
								NewPos.X = PPointSize.Maximum.X
							ElseIf PPointSize.Minimum.X > 0 AndAlso NewPos.X < PPointSize.Minimum.X Then
								NewPos.X = PPointSize.Minimum.X
							End If
							If PPointSize.Maximum.Y > 0 AndAlso NewPos.Y > PPointSize.Maximum.Y Then
								NewPos.Y = PPointSize.Maximum.Y
							ElseIf PPointSize.Minimum.Y > 0 AndAlso NewPos.Y < PPointSize.Minimum.Y Then
								NewPos.Y = PPointSize.Minimum.Y
							End If
							MyProperty.SetValue(MyPropertyOwner, NewPos)
					End Select
				End If
			End If
		End Sub

#End Region

	End Class

	''' <summary>
	''' Lets the property grid show font limits as one "min;max" string and expand them into their
	''' parts.
	''' </summary>
	Friend Class SLFontSizeTypeConverter
		Inherits ExpandableObjectConverter

		Public Sub New()

		End Sub

		''' <summary>
		''' The parameter named destType is the source type here; string input is accepted.
		''' </summary>
		Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destType As System.Type) As Boolean
			If destType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertFrom(context, destType)
		End Function

		Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal info As System.Globalization.CultureInfo, ByVal value As Object) As Object
			If TypeOf (value) Is String Then
				Try
					' Example: "8;12" gives Minimum 8 and Maximum 12; both parts go through CSng,
					' so the current culture's number format applies.
					Dim index As Integer = CType(value, String).IndexOf(";")
					If index <> -1 Then
						Dim fp As New SLFontSize
						fp.Minimum = CSng(CType(value, String).Substring(0, index))
						fp.Maximum = CSng(CType(value, String).Substring(index + 1, CType(value, String).Length - index - 1))
						Return fp
					End If
				Catch e As Exception
				End Try
				' Text without a semicolon, or with a part that does not parse, ends here as an
				' ArgumentException naming the input.
				Throw New ArgumentException("Cannot convert '" + CType(value, String) + "' to type SLFontSize")
			End If
			Return MyBase.ConvertFrom(context, info, value)
		End Function

		Public Overloads Overrides Function ConvertTo( _
		ByVal context As System.ComponentModel.ITypeDescriptorContext, _
		ByVal culture As System.Globalization.CultureInfo, _
		ByVal value As Object, _
		ByVal destType As System.Type) As Object
			If destType Is GetType(String) Then
				' Writes the same "min;max" format that ConvertFrom reads, so values round-trip
				' through the designer.
				Return CType(value, SLFontSize).Minimum.ToString() + ";" + CType(value, SLFontSize).Maximum.ToString()
			End If
			Return MyBase.ConvertTo(context, culture, value, destType)
		End Function

	End Class

End Namespace
