' Writes SVG for a GoShape in two steps. GenerateDefinitions registers the shape's brush and pen
' with the Writer. GenerateBody can first write a shadow copy inside a translated group and then
' writes the shape itself. Rectangles, rounded rectangles and ellipses get their own elements,
' matched by exact type, and every other shape is written as a path.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb.Svg
	Friend Class GeneratorGoShape
		Inherits GoSvgGenerator

		Public Sub New()
			TransformerType = GetType(GoShape)
		End Sub

		Public Overrides Sub GenerateBody(ByVal obj As Object)
			MyBase.GenerateBody(obj)
			Dim shape As GoShape = CType(obj, GoShape)

			' The path is built once and serves as the fallback for both the shadow and the main
			' shape.
			Dim gPath As GraphicsPath = shape.MakePath()
			Dim strPath As String = TranslateGraphicsPath(gPath)
			Dim brush As Brush = Nothing
			Dim pen As Pen = Nothing

			' A shadow is written only when the shape is shadowed and a View exists, because the
			' offset comes from that view.
			If shape.Shadowed AndAlso View IsNot Nothing Then
				Dim shadowOffset As SizeF = shape.GetShadowOffset(View)
				WriteStartElement("g")
				' XmlConvert writes culture-invariant numbers, so an offset of (3.5, 2) gives
				' "translate(3.5,2)".
				Dim strTransform As String = "translate(" + System.Xml.XmlConvert.ToString(shadowOffset.Width) + "," + System.Xml.XmlConvert.ToString(shadowOffset.Height) + ")"

				WriteAttrVal("transform", strTransform)

				' A shape with only an outline gets a shadow pen of the same width and no brush.
				' Any other shape gets only a shadow brush.
				If shape.Brush Is Nothing AndAlso shape.Pen IsNot Nothing Then
					pen = shape.GetShadowPen(View, shape.Pen.Width)
				Else
					brush = shape.GetShadowBrush(View)
				End If

				Dim t As Type = shape.[GetType]()
				' Matches the exact type, so subclasses of these types fall through to WritePath.
				If t Is GetType(GoRectangle) Then
					WriteRectangle(pen, brush, shape.Bounds)
				ElseIf t Is GetType(GoRoundedRectangle) Then
					Dim corner As New SizeF(0.0F, 0.0F)
					Dim roundRect As GoRoundedRectangle = TryCast(shape, GoRoundedRectangle)
					If roundRect IsNot Nothing Then
						corner = roundRect.Corner
					End If

					WriteRectangle(pen, brush, shape.Bounds, corner)
				ElseIf t Is GetType(GoEllipse) Then
					WriteEllipse(pen, brush, shape.Bounds)
				Else
					WritePath(pen, brush, strPath)
				End If

				WriteEndElement()
			End If

			' The main shape uses its own brush and pen, which replace the shadow values.
			brush = shape.Brush
			pen = shape.Pen

			Dim sType As Type = shape.[GetType]()
			If sType Is GetType(GoRectangle) Then
				WriteRectangle(pen, brush, shape.Bounds)
			ElseIf sType Is GetType(GoRoundedRectangle) Then
				Dim corner As New SizeF(0.0F, 0.0F)
				Dim roundRect As GoRoundedRectangle = TryCast(shape, GoRoundedRectangle)
				If roundRect IsNot Nothing Then
					corner = roundRect.Corner
				End If

				WriteRectangle(pen, brush, shape.Bounds, corner)
			ElseIf sType Is GetType(GoEllipse) Then
				WriteEllipse(pen, brush, shape.Bounds)
			Else
				WritePath(pen, brush, strPath)
			End If
		End Sub

		Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
			MyBase.GenerateDefinitions(obj)
			Dim shape As GoShape = CType(obj, GoShape)
			Dim b As Brush = shape.Brush
			If b IsNot Nothing Then
				Writer.DefineObject(b)
			End If
			Dim p As Pen = shape.Pen
			' A pen whose color is Color.Empty is not defined.
			If p IsNot Nothing AndAlso p.Color <> Color.Empty Then
				Writer.DefineObject(p)
			End If
		End Sub

	End Class

End Namespace
