Imports System.IO

Namespace Common.SmartPdf
''' <summary>
''' A page of the given size in points (612 x 792 is US Letter); its content streams are the
''' PdfStream objects in PdfStreams, drawn in order.
''' </summary>
Public Class PdfPage
    Inherits PdfObject

    Public Width As Double
    Public Height As Double
    Public PdfStreams As ArrayList

    Public Sub New(ByVal Width As Double, ByVal Height As Double)
        Me.Width = Width
        Me.Height = Height
        PdfStreams = New ArrayList
    End Sub

    ' Writes the page dictionary; PdfDocument numbers its pages tree 2.
    Friend Overrides Sub StreamObjectWrite(ByVal sw As StreamWriter, ByVal stream As Stream)
        sw.WriteLine(HeadObj)
        sw.Write("<</Type /Page /Parent 2 0 R /MediaBox [0 0 ")
        sw.Write(Width.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " ")
        sw.Write(Height.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "]")
        sw.Write(" /Resources << >> /Contents [")
        For Each s As PdfStream In PdfStreams
            sw.Write(s.HeadR)
        Next
        sw.WriteLine("]>>")
        sw.WriteLine("endobj")
    End Sub
End Class
End Namespace
