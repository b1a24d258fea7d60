' Writes an SVG rendering of a GoStroke: its graphics path becomes an SVG path string, and any
' arrowheads are first computed as point arrays. Order matters because later SVG elements paint
' over earlier ones. The order is an offset shadow group, then the highlight path, then the stroke
' itself, then each arrowhead in its end's style. The two arrowhead arrays are shared by the
' shadow and main steps, and a Nothing array marks an end with no arrowhead.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml


Namespace GoWeb.Svg
    Friend Class GeneratorGoStroke
        Inherits GoSvgGenerator


        Public Sub New()
            MyBase.New()
            ' GenerateBody casts its argument straight to GoStroke, matching the type registered
            ' here.
            Me.TransformerType = GetType(GoStroke)
        End Sub

        Public Overrides Sub GenerateBody(ByVal obj As Object)
            Dim str As GoStroke = CType(obj, GoStroke)

            Dim path As System.Drawing.Drawing2D.GraphicsPath = str.MakePath()

            ' Translated once; the same path string is reused for the shadow, highlight and main
            ' elements.
            Dim pstr As String = Me.TranslateGraphicsPath(path)

            ' Define arrowhead variables here
            Dim fm As PointF
            Dim tp As PointF
            Dim fPts As PointF() = Nothing
            Dim tPts As PointF() = Nothing

            ' An arrowhead needs a direction from anchor to end point, so strokes with fewer than
            ' two points get none. The array's upper bound is count minus one, giving exactly
            ' GetArrowheadPointsCount slots for CalculateArrowhead to fill.
            If str.FromArrow AndAlso str.PointsCount >= 2 Then
                fPts = New PointF(str.GetArrowheadPointsCount(False) - 1) {}

                fm = str.FromArrowAnchorPoint
                tp = str.FromArrowEndPoint
                str.CalculateArrowhead(fm, tp, False, fPts)
            End If

            If str.ToArrow AndAlso str.PointsCount >= 2 Then
                tPts = New PointF(str.GetArrowheadPointsCount(True) - 1) {}

                fm = str.ToArrowAnchorPoint
                tp = str.ToArrowEndPoint
                str.CalculateArrowhead(fm, tp, True, tPts)
            End If

            'Handle shadow
            If str.Shadowed AndAlso Me.View IsNot Nothing Then
                Dim shadowOffset As SizeF = str.GetShadowOffset(Me.View)

                Me.WriteStartElement("g")
                Dim translate As String = "translate(" & XmlConvert.ToString(shadowOffset.Width) & "," & XmlConvert.ToString(shadowOffset.Height) & ")"
                Me.WriteAttrVal("transform", translate)

                Dim shadowPen As Pen = If(str.Pen Is Nothing, Nothing, str.GetShadowPen(Me.View, str.Pen.Width))
                Dim shadowBrush As Brush = str.GetShadowBrush(Me.View)
                ' The shadow path is unfilled, and shadow arrowheads are written as polygons
                ' whatever their style.
                Me.WritePath(shadowPen, Nothing, pstr)

                If fPts IsNot Nothing Then
                    Me.WritePolygon(shadowPen, shadowBrush, fPts)
                End If

                If tPts IsNot Nothing Then
                    Me.WritePolygon(shadowPen, shadowBrush, tPts)
                End If
                Me.WriteEndElement()
            End If


            'Draw

            If str.Highlight Then
                If str.HighlightPen IsNot Nothing Then
                    Me.WritePath(str.HighlightPen, Nothing, pstr)
                End If
            End If

            Me.WritePath(str.Pen, Nothing, pstr)

            If fPts IsNot Nothing Then
                ' Arrowheads get a new pen of width 1 in the stroke color, disposed after writing.
                ' They are filled with the stroke brush only when that end is marked filled.
                Dim arrowPen As Pen = If(str.Pen Is Nothing, Nothing, New Pen(str.Pen.Color, 1))
                Dim arrowBrush As Brush = If(str.FromArrowFilled, str.Brush, Nothing)

                Select Case str.FromArrowStyle
                    Case GoStrokeArrowheadStyle.Polygon
                        Me.WritePolygon(arrowPen, arrowBrush, fPts)

                    ' Points 0 and 2 form the circle's diameter. For example, (0,0) and (6,8) give
                    ' center (3,4) and width 10, so the box is (-2,-1,10,10).
                    Case GoStrokeArrowheadStyle.Circle
                        Dim fm_X As Single = fPts(0).X
                        Dim fm_Y As Single = fPts(0).Y
                        Dim tp_X As Single = fPts(2).X
                        Dim tp_Y As Single = fPts(2).Y
                        Dim x As Single = (fm_X + tp_X) / 2.0F
                        Dim y As Single = (fm_Y + tp_Y) / 2.0F
                        Dim w As Single = CType(Math.Sqrt((fm_X - tp_X) * (fm_X - tp_X) + (fm_Y - tp_Y) * (fm_Y - tp_Y)), Single)

                        Me.WriteEllipse(arrowPen, arrowBrush, New RectangleF(x - w / 2.0F, y - w / 2.0F, w, w))

                    ' A cross is one line between points 1 and 3; any other style writes nothing
                    ' for this end.
                    Case GoStrokeArrowheadStyle.Cross
                        Dim fm_X As Single = fPts(1).X
                        Dim fm_Y As Single = fPts(1).Y
                        Dim tp_X As Single = fPts(3).X
                        Dim tp_Y As Single = fPts(3).Y

                        Me.WriteLine(arrowPen, New PointF(fm_X, fm_Y), New PointF(tp_X, tp_Y))
                End Select

                If arrowPen IsNot Nothing Then arrowPen.Dispose()
            End If

            If tPts IsNot Nothing Then
                Dim arrowPen As Pen = If(str.Pen Is Nothing, Nothing, New Pen(str.Pen.Color, 1))
                Dim arrowBrush As Brush = If(str.ToArrowFilled, str.Brush, Nothing)

                Select Case str.ToArrowStyle
                    Case GoStrokeArrowheadStyle.Polygon
                        Me.WritePolygon(arrowPen, arrowBrush, tPts)

                    Case GoStrokeArrowheadStyle.Circle
                        Dim fm_X As Single = tPts(0).X
                        Dim fm_Y As Single = tPts(0).Y
                        Dim tp_X As Single = tPts(2).X
                        Dim tp_Y As Single = tPts(2).Y
                        Dim x As Single = (fm_X + tp_X) / 2.0F
                        Dim y As Single = (fm_Y + tp_Y) / 2.0F
                        Dim w As Single = CType(Math.Sqrt((fm_X - tp_X) * (fm_X - tp_X) + (fm_Y - tp_Y) * (fm_Y - tp_Y)), Single)
                        Me.WriteEllipse(arrowPen, arrowBrush, New RectangleF(x - w / 2.0F, y - w / 2.0F, w, w))

                    Case GoStrokeArrowheadStyle.Cross
                        Dim fm_X As Single = tPts(1).X
                        Dim fm_Y As Single = tPts(1).Y
                        Dim tp_X As Single = tPts(3).X
                        Dim tp_Y As Single = tPts(3).Y
                        Me.WriteLine(arrowPen, New PointF(fm_X, fm_Y), New PointF(tp_X, tp_Y))
                End Select

                If arrowPen IsNot Nothing Then arrowPen.Dispose()
            End If


        End Sub

    End Class

End Namespace
