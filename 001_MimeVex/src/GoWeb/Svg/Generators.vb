' Turns GDI+ drawing primitives into SVG elements using the inherited XML writer methods,
' converting pens, brushes, rectangles, point arrays and graphics paths into SVG attribute text.
' Each shape method opens its element, writes fill attributes, then stroke attributes, then
' geometry, and closes the element, so one call yields one complete element. Fill and stroke
' details are passed to the writer's InvokeGenerateAttributes for the brush or pen's runtime type,
' and a missing brush or pen becomes "none". The GoObject generator wraps each viewable object in
' a g group, optionally inside an a link, and adds id, cursor, desc and title content taken from
' the GoSvgWriter.
Imports System.Drawing
Imports System.Xml
Imports MimeVex.GoWeb
Imports MimeVex.GoWeb.Xml
Imports MimeVex.GoWeb.Svg

Namespace GoWeb.Svg
''' <summary>
''' GoXmlTransformer for SVG graphics
''' </summary>
Public Class GoSvgGenerator
	Inherits GoXmlTransformer

#Region "primitives"

	'translate color alpha to an svg opacity value
	Public Overridable Function TranslateAlpha(ByVal c As System.Drawing.Color) As String
		' Scales the 0–255 alpha byte to SVG's 0–1 opacity range: A=255 gives 1, and A=128 gives
		' about 0.502.
		Return XmlConvert.ToString(CType(c.A / 255.0F, Single))
	End Function

	'translate color to rgb(R,G,B) as svg color
	Public Overridable Function TranslateColor(ByVal c As System.Drawing.Color) As String
		' Alpha is dropped here, so Color.Red yields "rgb(255,0,0)" and any transparency has to be
		' written separately through TranslateAlpha.
		Return "rgb(" & XmlConvert.ToString(c.R) & "," & XmlConvert.ToString(c.G) & "," & XmlConvert.ToString(c.B) & ")"
	End Function

	''' <summary>
	''' convert a gdi GraphicsPath to an svg path description
	''' </summary>
	Public Overridable Function TranslateGraphicsPath(ByVal path As System.Drawing.Drawing2D.GraphicsPath) As String
		Dim points As PointF() = path.PathPoints
		Dim types As Byte() = path.PathTypes
		Dim svgPath As String = ""
		Dim svgCmd As String = ""
		Dim desired As String = ""
		Dim j As Integer
		' Points and type bytes are read in step, and the loop stops at the shorter array if their
		' lengths differ.
		For j = 0 To Math.Min(points.Length, types.Length) - 1
			desired = "M"
			Dim t As Integer = types(j)
			Dim close As Boolean = False
			' The 128 flag marks the last point of a figure, so "Z" is appended after that point's
			' coordinates.
			If (t And 128) <> 0 Then ' End of a figure
				close = True
				t = (t And 127)
			End If
			' The low three bits of the GDI+ point type choose the command: 0 is a figure start
			' (M), 1 a line (L) and 3 a Bezier point (C).
			Dim b As Integer = t And 7
			Select Case b
				Case 0
					desired = "M"
				Case 1
					desired = "L"
				Case 3
					desired = "C"
				Case Else ' unknown, hope its like the protoype
					desired = "?" & XmlConvert.ToString(t) & "?"
			End Select

			' A command letter is written only when it changes, because SVG reuses the previous
			' command for further coordinate pairs; types 0,1,1 on (0,0),(10,0),(20,5) give "M0 0
			' L10 0 20 5 ".
			If desired <> svgCmd Then
				svgPath &= desired
				svgCmd = desired
			End If
			svgPath = [String].Concat(svgPath, XmlConvert.ToString(points(j).X), " ", XmlConvert.ToString(points(j).Y), " ")
			If close Then
				svgPath &= "Z "
			End If
		Next
		Return svgPath
	End Function

	''' <summary>
	''' output fill brush subelement
	''' </summary>
	Public Overridable Sub WriteBrushAttributes(ByVal b As System.Drawing.Brush)
		If (b Is Nothing) Then
			WriteAttrVal("fill", "none")
		Else
			' A non-null brush is rendered by whatever transformer the writer selects for the
			' brush's runtime type.
			Me.Writer.InvokeGenerateAttributes(b.GetType, b)
		End If
	End Sub

	''' <summary>
	''' Write an opening ellipse element with attributes
	''' </summary>
	Public Overridable Sub WriteEllipse(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal r As System.Drawing.RectangleF)
		WriteStartElement("ellipse")

		WriteBrushAttributes(b)
		WritePenAttributes(p)

		' SVG ellipses use a center and radii taken from the bounding rectangle: r=(10,20,40,30)
		' gives cx 30, cy 35, rx 20, ry 15.
		WriteAttrVal("cx", r.X + r.Width / 2.0F)
		WriteAttrVal("cy", r.Y + r.Height / 2.0F)
		WriteAttrVal("rx", r.Width / 2.0F)
		WriteAttrVal("ry", r.Height / 2.0F)

		WriteEndElement()
	End Sub

	''' <summary>
	''' Write an opening line element with attributes
	''' </summary>
	Public Overridable Overloads Sub WriteLine(ByVal p As System.Drawing.Pen, ByVal a As PointF, ByVal b As PointF)
		WriteStartElement("line")

		' A line has no interior, so fill is always written as none.
		WriteBrushAttributes(Nothing)
		WritePenAttributes(p)

		WriteAttrVal("x1", a.X)
		WriteAttrVal("y1", a.Y)
		WriteAttrVal("x2", b.X)
		WriteAttrVal("y2", b.Y)

		WriteEndElement()
	End Sub

	''' <summary>
	''' Write line element with coordinate components
	''' </summary>
	Public Overloads Sub WriteLine(ByVal p As System.Drawing.Pen, ByVal ax As Single, ByVal ay As Single, ByVal bx As Single, ByVal by As Single)
		WriteLine(p, New PointF(ax, ay), New PointF(bx, by))
	End Sub

	''' <summary>
	''' Write a polyline element with points
	''' </summary>
	Public Overridable Sub WriteLines(ByVal p As System.Drawing.Pen, ByVal v As PointF())
		WriteStartElement("polyline")

		WriteBrushAttributes(Nothing)
		WritePenAttributes(p)

		Dim s As String = ""
		Dim j As Integer
		For j = 0 To v.Length - 1
			Dim pt As PointF = v(j)
			' Builds the points attribute as space-separated "x,y" pairs, for example "0,0 10,5 ".
			s = [String].Concat(s, XmlConvert.ToString(pt.X), ",", XmlConvert.ToString(pt.Y), " ")
		Next
		WriteAttrVal("points", s)

		WriteEndElement()
	End Sub

	''' <summary>
	''' Write a complete path element
	''' </summary>
	Public Overridable Sub WritePath(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal pathdesc As String)
		WriteStartElement("path")

		WriteBrushAttributes(b)
		WritePenAttributes(p)
		WriteAttrVal("d", pathdesc)

		WriteEndElement()
	End Sub

	''' <summary>
	''' write pen subelement
	''' </summary>
	Public Overridable Sub WritePenAttributes(ByVal p As System.Drawing.Pen)
		' A pen whose color is Color.Empty is treated like no pen at all and produces stroke none.
		If (p Is Nothing OrElse p.Color = Color.Empty) Then
			WriteAttrVal("stroke", "none")
		Else
			Me.Writer.InvokeGenerateAttributes(p.GetType, p)
		End If
	End Sub

	''' <summary>
	''' Write a polygon path
	''' </summary>
	Public Overridable Sub WritePolygon(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal poly As PointF())
		' With fewer than two points nothing is written, not even an empty element.
		If poly Is Nothing OrElse poly.Length < 2 Then
			Exit Sub
		End If

		Dim svg As String = "M" & XmlConvert.ToString(poly(0).X) & " " & XmlConvert.ToString(poly(0).Y) & " "
		Dim i As Integer
		For i = 1 To poly.Length - 1
			Dim pt As PointF = poly(i)
			svg &= "L" & XmlConvert.ToString(pt.X) & " " & XmlConvert.ToString(pt.Y) & " "
		Next

		' "Z" closes the outline back to the first point, so the array does not need to repeat it
		' at the end.
		svg &= "Z"
		WritePath(p, b, svg)
	End Sub

	''' <summary>
	''' Write a rectangle element with attributes
	''' </summary>
	Public Overloads Sub WriteRectangle(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal r As System.Drawing.RectangleF)
		WriteRectangle(p, b, r, New SizeF(0, 0))
	End Sub

	''' <summary>
	''' Write a rectangle element with attributes
	''' </summary>
	Public Overridable Overloads Sub WriteRectangle(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal r As System.Drawing.RectangleF, ByVal corner As System.Drawing.SizeF)
		WriteStartElement("rect")

		WriteBrushAttributes(b)
		WritePenAttributes(p)

		WriteAttrVal("x", r.X)
		WriteAttrVal("y", r.Y)
		WriteAttrVal("width", r.Width)
		WriteAttrVal("height", r.Height)
		' Corner radii are written only when both are positive, so the zero SizeF passed by the
		' other overloads produces square corners.
		If corner.Width > 0 AndAlso corner.Height > 0 Then
			WriteAttrVal("rx", corner.Width)
			WriteAttrVal("ry", corner.Height)
		End If

		WriteEndElement()
	End Sub

	''' <summary>
	''' Write a rectangle element with attributes
	''' </summary>
	Public Overloads Sub WriteRectangle(ByVal p As System.Drawing.Pen, ByVal b As System.Drawing.Brush, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
		WriteRectangle(p, b, New RectangleF(x, y, w, h), New SizeF(0, 0))
	End Sub

#End Region 'primitives

	Public ReadOnly Property View() As GoView
		Get
			' The cast requires the Writer to be a GoSvgWriter; with any other writer type it
			' throws InvalidCastException.
			Return CType(Writer, GoSvgWriter).View
		End Get
	End Property

End Class '~class GoSvgGenerator

''' <summary>
''' generic generator for GoObjects
''' </summary>
Friend Class GeneratorGoObject
		Inherits GoSvgGenerator

		Public Sub New()
			' Associates this generator with the GoObject type.
			TransformerType = GetType(GoObject)
		End Sub

		Public Overrides Sub GenerateAttributes(ByVal obj As Object)
			MyBase.GenerateAttributes(obj)
			Dim s As GoObject = CType(obj, GoObject)

			Dim sid As String = CType(Writer, GoSvgWriter).GetSelectionId(s)
			' A null or empty selection id means no id attribute is written.
			If (Not (sid Is Nothing)) AndAlso (Not sid = "") Then
				WriteAttrVal("id", "I" & sid)  ' id must start with a letter
			End If

			' Cursor attributes appear only when the writer's Cursors flag is set, and the name is
			' standardized through the view when one exists.
			If CType(Writer, GoSvgWriter).Cursors Then
				Dim n As String = s.GetCursorName(View)
				If (Not (n Is Nothing)) Then
					If (Not (View Is Nothing)) Then
						n = View.StandardizeCursorName(n)
					End If
					WriteAttrVal("cursor", n)
				End If
			End If
		End Sub

		Public Overrides Sub GenerateBody(ByVal obj As Object)
			MyBase.GenerateBody(obj)
			Dim s As GoObject = CType(obj, GoObject)
			' ToolTip and Text subelements
			Dim tp As IGoLabeledPart = TryCast(s, IGoLabeledPart)
			' Labeled parts place their text in a desc child element.
			If (Not (tp Is Nothing)) Then
				WriteStartElement("desc")
				WriteTextBody(tp.Text)
				WriteEndElement()
			End If

			Dim tooltip As String = s.GetToolTip(View)
			If (Not (tooltip Is Nothing)) Then
				WriteStartElement("title")
				' Line breaks are replaced with spaces in the title, so "a" CR LF "b" becomes "a
				' b".
				tooltip = tooltip.Replace(ControlChars.Cr, " "c)
				tooltip = tooltip.Replace(ControlChars.Lf, " "c)
				WriteTextBody(tooltip)
				WriteEndElement()
			End If
		End Sub

		Public Overrides Function GenerateElement(ByVal obj As Object) As Boolean
			Dim s As GoObject = CType(obj, GoObject)
			Dim href As String = CType(Writer, GoSvgWriter).GetHref(s)
			' When the writer supplies an href, an a element is opened before the g group to wrap
			' it.
			If (Not (href Is Nothing)) Then
				WriteStartElement("a")
				WriteAttrVal("xlink:href", href)
			End If

			WriteStartElement("g")
			Return True
		End Function

		Public Overrides Sub GenerateElementFinish(ByVal obj As Object)
			MyBase.GenerateElementFinish(obj)
			Dim s As GoObject = CType(obj, GoObject)
			' GetHref is queried a second time here, so it must give the same null or non-null
			' result as in GenerateElement, or the a tags will not balance.
			If (Not (CType(Writer, GoSvgWriter).GetHref(s) Is Nothing)) Then
				WriteEndElement()  ' close if it is a href
			End If
		End Sub

		Public Overrides Function SkipGeneration(ByVal obj As Object) As Boolean
			Dim s As GoObject = CType(obj, GoObject)
			' Objects for which CanView returns false get no output.
			Return Not s.CanView()
		End Function

	End Class '~ GeneratorGoObject
End Namespace
