' Writes PDF content-stream operators for a sequence of elements, emitting only the state that
' changed since the previous element. Text elements are wrapped in BT/ET pairs, and font, fill
' colour (rg), stroke colour (RG) and line width lines appear only on change. Each element then
' writes its own bytes straight to the underlying stream. Finish must be called last to close an
' open text section.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization

Namespace Common.SmartPdf
    Friend Class PdfStreamWriter
        Private ph As Double
        Private LastElement As PdfStreamElement
        Private finished As Boolean
        Private sw As StreamWriter
        Friend Sub New(ByVal Stream As Stream, ByVal PageHeight As Double)
            ph = PageHeight
            ' A non-text sentinel element with empty colours and width -1 makes the first real
            ' element's width always differ, so it is written.
            LastElement = New PdfLine(New PointF(0, 0), New PointF(1, 1), Color.Empty, 1)
            CType(LastElement, PdfLine).strokeWidth_ = -1
            sw = New StreamWriter(Stream)
        End Sub

        Friend Sub Write(ByVal StreamElement As PdfStreamElement)
            StreamElement.pageHeight = ph

            If StreamElement.IsText AndAlso Not LastElement.IsText Then
                'Start a text section
                sw.WriteLine("BT")
            End If

            If Not StreamElement.IsText AndAlso LastElement.IsText Then
                'Finish a text section
                sw.WriteLine("ET")
            End If

            ' Fonts are compared by reference, so an equal but separate font object is emitted
            ' again.
            If StreamElement.Font IsNot Nothing AndAlso LastElement.Font IsNot StreamElement.Font Then
                sw.WriteLine(Utility.FontToFontLine(StreamElement.Font))
            End If

            If StreamElement.Colorrg <> Color.Empty AndAlso LastElement.Colorrg <> StreamElement.Colorrg Then
                sw.WriteLine(Utility.ColorrgLine(StreamElement.Colorrg))
            End If

            If StreamElement.ColorRG <> Color.Empty AndAlso LastElement.ColorRG <> StreamElement.ColorRG Then
                sw.WriteLine(Utility.ColorRGLine(StreamElement.ColorRG))
            End If

            If StreamElement.StrokeWidth > -1 AndAlso LastElement.StrokeWidth <> StreamElement.StrokeWidth Then
                sw.WriteLine(StreamElement.StrokeWidth.ToString("0.##", CultureInfo.InvariantCulture) & " w")
            End If

            ' Buffered operator text must reach the stream before the element writes to the base
            ' stream directly, or the order would be wrong.
            sw.Flush()

            StreamElement.StreamElementWrite(sw.BaseStream)

            LastElement = StreamElement
        End Sub

        Friend Sub Finish()

            ' The flag keeps a repeated Finish from writing a second ET.
            If Not finished Then
                finished = True

                If LastElement.IsText Then
                    sw.WriteLine("ET")
                End If
            End If
            sw.Flush()
        End Sub
    End Class

End Namespace
