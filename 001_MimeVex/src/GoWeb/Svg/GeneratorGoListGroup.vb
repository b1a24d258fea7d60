Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml

Namespace GoWeb.Svg

  Friend Class GeneratorLinearGradientBrush
    Inherits GoSvgGenerator

    Public Sub New()
      TransformerType = GetType(LinearGradientBrush)
    End Sub

    Public Overrides Sub GenerateAttributes(ByVal obj As Object)
      MyBase.GenerateAttributes(obj)

      Dim b As LinearGradientBrush = CType(obj, LinearGradientBrush)
      Dim id As String = Writer.FindShared(b)
      ' No fill is written unless GenerateDefinitions has already registered this brush.
      If id IsNot Nothing Then
        WriteAttrVal("fill", "url(#B" & id & ")")
      End If
    End Sub

    Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
      MyBase.GenerateDefinitions(obj)

      Dim b As LinearGradientBrush = CType(obj, LinearGradientBrush)
      Dim id As String = Writer.FindShared(b)
      ' The gradient is written only once per shared brush. Later brushes that are already
      ' registered reuse the id, and the "B" prefix must match the url(#B...) written in
      ' GenerateAttributes.
      If id Is Nothing Then
        id = Writer.MakeShared(b)

        ' Start an element for the linearGradient.
        WriteStartElement("linearGradient")

        ' Add an id attribute to the linearGradient element.
        WriteAttrVal("id", "B" & id)

        ' Add the required gradientUnits attribute with
        ' the value userSpaceOnUse.
        WriteAttrVal("gradientUnits", "userSpaceOnUse")

        ' Write spreadMethod attrubute to handle GoBrush.WrapMode.
        Select Case b.WrapMode
          Case WrapMode.Clamp
            WriteAttrVal("spreadMethod", "pad")
          Case WrapMode.Tile
            WriteAttrVal("spreadMethod", "repeat")
          ' TileFlipX, TileFlipY and TileFlipXY all map to reflect.
          Case Else
            WriteAttrVal("spreadMethod", "reflect")
        End Select

        ' Transform the endpoint coordinates for the
        ' linearGradient element x1, y1, x2, and y2 attributes.
        ' Add them as attributes.
        Dim r As RectangleF = b.Rectangle
        ' The gradient axis is the top edge of the brush rectangle, run through the brush
        ' transform. For example, a rectangle at (10, 20) with width 100 and an identity transform
        ' gives x1=10, y1=20, x2=110, y2=20.
        Dim pts(1) As PointF
        pts(0) = New PointF(r.Left, r.Top)
        pts(1) = New PointF(r.Right, r.Top)
        b.Transform.TransformPoints(pts)
        WriteAttrVal("x1", pts(0).X)
        WriteAttrVal("y1", pts(0).Y)
        WriteAttrVal("x2", pts(1).X)
        WriteAttrVal("y2", pts(1).Y)

        ' If any exception is thrown here, including one from reading InterpolationColors, the
        ' Catch writes two stops at offsets 0 and 1 from LinearColors.
        Try
          ' Assuming that b.InterpolationColors is a valid ColorBlend,
          ' if you're using something other than Linear GoBlendImage,
          ' this will work best.  It outputs a gradient using the more
          ' accurate InterpolationColors property.
          Dim blend As ColorBlend = b.InterpolationColors

          ' Write an element for each item in the blend.
          For i As Integer = 0 To blend.Colors.Length - 1
            Dim c As Color = blend.Colors(i)
            Dim pos As Single = blend.Positions(i)

            ' Start an element for the color.
            WriteStartElement("stop")

            ' Write an attribute for the color's position.
            WriteAttrVal("offset", pos)

            ' Write an attribute for the color.
            WriteAttrVal("stop-color", TranslateColor(c))

            ' Write an attribute for the color's alpha.
            WriteAttrVal("stop-opacity", TranslateAlpha(c))

            ' End the element.
            WriteEndElement()
          Next
        Catch ex As Exception
          ' Getting InterpolationColors failed, you probably
          ' did not specify a GoBrush.Blend for the Brush,
          ' use the LinearColors property instead.
          ' This will only handle gradients whose Blend has
          ' a Colors.Lenght greater than two.

          Dim colors As Color() = b.LinearColors

          ' Write the starting element.
          ' Start an element for the color.
          WriteStartElement("stop")

          ' Write an attribute for the color's position.
          WriteAttrVal("offset", "0")

          ' Write an attribute for the color.
          WriteAttrVal("stop-color", TranslateColor(colors(0)))

          ' Write an attribute for the color's alpha.
          WriteAttrVal("stop-opacity", TranslateAlpha(colors(0)))

          ' End the element.
          WriteEndElement()

          ' Write the stop element.
          ' Start an element for the color.
          WriteStartElement("stop")

          ' Write an attribute for the color's position.
          WriteAttrVal("offset", "1")

          ' Write an attribute for the color.
          WriteAttrVal("stop-color", TranslateColor(colors(1)))

          ' Write an attribute for the color's alpha.
          WriteAttrVal("stop-opacity", TranslateAlpha(colors(1)))

          ' End the element.
          WriteEndElement()
        End Try

        ' End the linearGradient element.
        WriteEndElement()
      End If
    End Sub
  End Class

  Friend Class GeneratorGoListGroup
    Inherits GoSvgGenerator

    Public Sub New()
      TransformerType = GetType(GoListGroup)
    End Sub

    Public Overrides Sub GenerateBody(ByVal obj As Object)
      Dim list As GoListGroup = CType(obj, GoListGroup)
      ' The shadow needs a view for its offset. It is written before the group's own rectangle so
      ' it lies underneath.
      If list.Shadowed AndAlso View IsNot Nothing Then
        Dim so As SizeF = list.GetShadowOffset(View)
        Dim sb As RectangleF = list.Bounds
        sb.X += so.Width
        sb.Y += so.Height

        ' A group with no fill but a border casts an outline shadow of the border's width.
        ' Otherwise the shadow is filled.
        If list.Brush Is Nothing AndAlso list.BorderPen IsNot Nothing Then
          WriteRectangle(list.GetShadowPen(View, list.BorderPen.Width), Nothing, sb, list.Corner)
        Else
          WriteRectangle(Nothing, list.GetShadowBrush(View), sb, list.Corner)
        End If
      End If

      WriteRectangle(list.BorderPen, list.Brush, list.Bounds, list.Corner)

      Dim pLine As Pen = list.LinePen
      If pLine IsNot Nothing Then
        Dim x As Single = list.Left
        Dim y As Single = list.Top
        Dim w As Single = list.Width
        Dim h As Single = list.Height

        ' The gap is never narrower than the line pen, so the line cannot overlap the items.
        Dim space As Single = Math.Max(pLine.Width, list.Spacing)
        Dim topLeft As SizeF = list.TopLeftMargin
        Dim bottomRight As SizeF = list.BottomRightMargin

        If list.Orientation = Orientation.Vertical Then
          Dim sy As Single = y + topLeft.Height ' start Y-value
          Dim chY As Single = 0            ' accumulate height
          Dim d As String = ""
          For i As Integer = 0 To list.Count - 1
            Dim e As GoObject = list(i)
            ' Null or hidden items take no space and add no divider.
            If e IsNot Nothing AndAlso e.CanView() Then
              ' The chY > 0 test skips the divider before the first visible item. Items with zero
              ' height also leave chY at 0, so they get no divider before them.
              If chY > 0 Then
                ' The divider sits in the middle of the gap after the items so far. For example,
                ' if the first visible item is 30 high and the gap is 4, the line is at sy + 32.
                ' It spans the full width and ignores the margins.
                d &= " M" & XmlConvert.ToString(x) &
                  " " & XmlConvert.ToString(sy + chY + space / 2.0F) &
                  " h" & XmlConvert.ToString(w)
                chY += space
              End If
              chY += e.Height
            End If
          Next

          ' d stays empty when there are fewer than two visible items.
          WritePath(pLine, Nothing, d)
        Else
          Dim sx As Single = x + topLeft.Width ' start X-value
          Dim chX As Single = 0           ' accumulate width
          Dim d As String = ""
          For i As Integer = 0 To list.Count - 1
            Dim e As GoObject = list(i)
            If e IsNot Nothing AndAlso e.CanView() Then
              If chX > 0 Then
                d &= " M" & XmlConvert.ToString(sx + chX + space / 2.0F) &
                  " " & XmlConvert.ToString(y) &
                  " v" & XmlConvert.ToString(h)
                chX += space
              End If
              chX += e.Width
            End If
          Next

          WritePath(pLine, Nothing, d)
        End If
      End If

      MyBase.GenerateBody(obj)
    End Sub

    Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
      MyBase.GenerateDefinitions(obj)

      Dim list As GoListGroup = CType(obj, GoListGroup)
      Dim b As Brush = list.Brush
      If b IsNot Nothing Then
        Writer.DefineObject(b)
      End If

      Dim p As Pen = list.LinePen
      ' Pens whose colour is Color.Empty are not defined.
      If p IsNot Nothing AndAlso p.Color <> Color.Empty Then
        Writer.DefineObject(p)
      End If

      p = list.BorderPen
      If p IsNot Nothing AndAlso p.Color <> Color.Empty Then
        Writer.DefineObject(p)
      End If
    End Sub
  End Class

End Namespace
