' Converts System.Drawing brushes and pens into SVG presentation attributes. Each generator
' declares the .NET type it handles through TransformerType and lets the base class write its
' attributes first. It then writes fill or stroke values, adding an opacity attribute only when
' the color is not fully opaque.
Option Explicit On 
Option Strict On

Imports System.Drawing

Namespace GoWeb.Svg

Friend Class GeneratorSolidBrush
    Inherits GoSvgGenerator

    Sub New()
        TransformerType = GetType(System.Drawing.SolidBrush)
    End Sub

    Public Overrides Sub GenerateAttributes(ByVal obj As Object)
        MyBase.GenerateAttributes(obj)

        Dim b As SolidBrush = CType(obj, SolidBrush)
        WriteAttrVal("fill", TranslateColor(b.Color))
        If b.Color.A <> 255 Then
            WriteAttrVal("fill-opacity", TranslateAlpha(b.Color))
        End If
    End Sub

End Class


Friend Class GeneratorPen
    Inherits GoSvgGenerator

    Sub New()
        TransformerType = GetType(System.Drawing.Pen)
    End Sub

    Public Overrides Sub GenerateAttributes(ByVal obj As Object)
        MyBase.GenerateAttributes(obj)

        Dim p As Pen = CType(obj, Pen)

        WriteAttrVal("stroke", TranslateColor(p.Color))

        Dim w As Single = p.Width
        ' The width is rounded to the nearest integer (ties to even) only to pick a case. A width
        ' rounding to 0, such as 0.4, writes "1px" so hairline pens stay visible. A width rounding
        ' to 1 writes nothing, leaving SVG's default of 1. Any other width is written exactly, so
        ' 1.7 writes 1.7.
        Select Case Convert.ToInt32(w)
            Case 0
                WriteAttrVal("stroke-width", "1px")
            Case 1
            ' Do nothing
            Case Else
                WriteAttrVal("stroke-width", w)
        End Select

        If p.Color.A <> 255 Then
            WriteAttrVal("stroke-opacity", TranslateAlpha(p.Color))
        End If

        If p.DashOffset > 0 Then
            WriteAttrVal("stroke-dashoffset", p.DashOffset)
        End If
        If p.DashStyle <> Drawing2D.DashStyle.Solid Then
            ' GDI+ dash lengths are multiples of the pen width, so each one is scaled by the
            ' width, or by 1 for pens rounding to 0. For example, width 2 with pattern {3,1} gives
            ' "6,2"; the invariant culture keeps "." as the decimal separator.
            Dim nums() As Single = p.DashPattern
            Dim result As String = ""
            For i As Integer = 0 To nums.Length - 1
                If i > 0 Then
                    result &= ","
                End If
                result &= (nums(i) * If(Convert.ToInt32(w) = 0, 1.0F, w)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Next i
            WriteAttrVal("stroke-dasharray", result)
        End If
    End Sub

End Class


End Namespace
