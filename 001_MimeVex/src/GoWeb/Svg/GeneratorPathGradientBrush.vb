' Converts a PathGradientBrush into an SVG radialGradient. GenerateDefinitions registers the brush
' with the shared Writer and emits the gradient once, under an id made of B plus the registered
' key. GenerateAttributes then points fill at that id. Definitions must be generated before
' attributes, because a brush that is not registered gets no fill. Wrap mode, center point and
' colors map to spreadMethod, focus and stop elements.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb.Svg

   Friend Class GeneratorPathGradientBrush
      Inherits GoSvgGenerator

      Public Sub New()
         TransformerType = GetType(PathGradientBrush)
      End Sub

      Public Overrides Sub GenerateAttributes(ByVal obj As Object)
         MyBase.GenerateAttributes(obj)
         Dim brush As PathGradientBrush = CType(obj, PathGradientBrush)
         Dim brushId As String = Writer.FindShared(brush)
         ' Brushes not yet registered by GenerateDefinitions get no fill attribute.
         If brushId IsNot Nothing Then
            WriteAttrVal("fill", "url(#B" & brushId & ")")
         End If
      End Sub

      Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
         MyBase.GenerateDefinitions(obj)
         Dim brush As PathGradientBrush = CType(obj, PathGradientBrush)
         Dim brushId As String = Writer.FindShared(brush)
         ' Brushes that are already registered are skipped, so each brush yields one definition.
         If brushId Is Nothing Then
            brushId = Writer.MakeShared(brush)
            WriteStartElement("radialGradient")
            WriteAttrVal("id", "B" & brushId)
            WriteAttrVal("viewBox", "0 0 1 1")

            'Using surround color arrays in path gradient is a nightmare: it only
            'seems that one better matching color in the array is used, no iteration
            'through the array. No way to make all the shape contours

            Dim mode As WrapMode = brush.WrapMode
            ' Clamp maps to pad and Tile to repeat, while every flip mode falls through to
            ' reflect.
            Select Case mode
               Case WrapMode.Clamp
                  WriteAttrVal("spreadMethod", "pad")
               Case WrapMode.Tile
                  WriteAttrVal("spreadMethod", "repeat")
               Case Else
                  WriteAttrVal("spreadMethod", "reflect")
            End Select

            'focus
            Dim box As RectangleF = brush.Rectangle
            ' Focus is the center point as a fraction of the bounding rectangle: X 10, width 100
            ' and center 60 give fx 0.5.
            WriteAttrVal("fx", (brush.CenterPoint.X - box.X) / box.Width)
            WriteAttrVal("fy", (brush.CenterPoint.Y - box.Y) / box.Height)

            ' Any exception while reading colors is swallowed, which keeps the stops already
            ' written and still closes the element below.
            Try
               Dim cb As ColorBlend = brush.InterpolationColors
               Dim colors As Color() = brush.SurroundColors

               Dim fs As PointF = brush.FocusScales
               ' Averages both focus scales, so for example 0.2 and 0.4 give 0.3.
               Dim fsx As Single = (fs.X + fs.Y) / 2.0F

               ' Without a usable color blend, three stops are written: the center color at 0 and
               ' again at the clamped focus average, then only the first surround color at 1.
               If cb.Colors.Length < 2 AndAlso colors.Length > 0 Then
                  Dim ccolor As Color = brush.CenterColor
                  Dim cpos As Single = 0.0F

                  WriteStartElement("stop")
                  WriteAttrVal("offset", cpos)
                  WriteAttrVal("stop-color", TranslateColor(ccolor))
                  WriteAttrVal("stop-opacity", TranslateAlpha(ccolor))
                  WriteEndElement()

                  ' Clamps the averaged scale into 0 to 1, so 1.4 becomes 1 and -0.2 becomes 0.
                  cpos = Math.Min(Math.Max(0.0F, fsx), 1.0F)
                  WriteStartElement("stop")
                  WriteAttrVal("offset", cpos)
                  WriteAttrVal("stop-color", TranslateColor(ccolor))
                  WriteAttrVal("stop-opacity", TranslateAlpha(ccolor))
                  WriteEndElement()

                  ccolor = brush.SurroundColors(0)
                  cpos = 1.0F
                  WriteStartElement("stop")
                  WriteAttrVal("offset", cpos)
                  WriteAttrVal("stop-color", TranslateColor(ccolor))
                  WriteAttrVal("stop-opacity", TranslateAlpha(ccolor))
                  WriteEndElement()

               Else
                  ' Otherwise each blend color becomes a stop at its own position.
                  For i As Integer = 0 To cb.Colors.Length - 1
                     Dim stopColor As Color = cb.Colors(i)
                     Dim pos As Single = cb.Positions(i)
                     WriteStartElement("stop")
                     WriteAttrVal("offset", pos)
                     WriteAttrVal("stop-color", TranslateColor(stopColor))
                     WriteAttrVal("stop-opacity", TranslateAlpha(stopColor))
                     WriteEndElement()
                  Next
               End If
            Catch
            End Try

            WriteEndElement() 'radialGradient
         End If
      End Sub

   End Class
End Namespace
