Imports System.Drawing
Imports System.Text
Imports System.Text.RegularExpressions
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Imports MimeVex.Common.SmartPdf

Public Class PdfDocumentTests

    ' A 200 x 100 page: two red 4 pt lines 20 and 60 from the top, one blue 2.5 pt line down the middle.
    Private Shared Function Drawing(ByVal compress As Boolean) As PdfDocument
        ' FlateCompression decides whether the page's content stream is deflated. The tests build
        ' the same drawing both ways to compare.
        Dim doc As New PdfDocument With {.FlateCompression = compress}
        Dim page As New PdfPage(200, 100)
        Dim s As New PdfStream(page)
        s.StreamObjectElements.Add(New PdfLine(New PointF(10, 20), New PointF(190, 20), Color.Red, 4))
        s.StreamObjectElements.Add(New PdfLine(New PointF(10, 60), New PointF(190, 60), Color.Red, 4))
        s.StreamObjectElements.Add(New PdfLine(New PointF(100, 0), New PointF(100, 100), Color.Blue, 2.5))
        page.PdfStreams.Add(s)
        doc.Pages.Add(page)
        Return doc
    End Function

    ' The file as one char a byte, so string indexes are file offsets.
    Private Shared Function Bytes(ByVal doc As PdfDocument) As String
        Dim ms As New MemoryStream
        doc.Save(ms)
        ' Code page 28591 (ISO-8859-1) maps each byte to the character of the same value, so the
        ' round trip loses nothing.
        Return Encoding.GetEncoding(28591).GetString(ms.ToArray())
    End Function

    Private Shared Function StreamData(ByVal pdf As String, ByRef dictionary As String) As String
        ' Takes the first dictionary followed by "stream", which is the page's content stream
        ' since the drawing has one stream.
        Dim m = Regex.Match(pdf, "<<([^>]*)>>\r?\nstream\r?\n")
        Dim length = Integer.Parse(Regex.Match(m.Groups(1).Value, "/Length (\d+)").Groups(1).Value)
        dictionary = m.Groups(1).Value
        ' The declared /Length must be exact: endstream has to start right after that many bytes
        ' plus an end-of-line.
        Assert.Matches("^\r?\nendstream", pdf.Substring(m.Index + m.Length + length))
        Return pdf.Substring(m.Index + m.Length, length)
    End Function

    <Fact>
    Public Sub SavesLinesThatRender()
        Dim dir = Path.Combine(Path.GetTempPath(), "pdftest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim file = Path.Combine(dir, "lines.pdf")
            Drawing(True).Save(file)
            Dim pdf = Encoding.GetEncoding(28591).GetString(IO.File.ReadAllBytes(file))

            Dim xref = Integer.Parse(Regex.Match(pdf, "startxref\r?\n(\d+)\r?\n%%EOF$").Groups(1).Value)
            ' "0 5" announces five entries: the free object 0 and objects 1 to 4.
            Assert.StartsWith("xref" & vbCrLf & "0 5" & vbCrLf & "0000000000 65535 f" & vbCrLf, pdf.Substring(xref))
            For id = 1 To 4
                ' "xref" + CRLF is 6 characters and "0 5" + CRLF is 5, so entry 0 starts at xref +
                ' 11. Each entry is 20 bytes, so entry 3 starts at xref + 71, and its first 10
                ' digits are the object's byte offset.
                Dim offset = Integer.Parse(pdf.Substring(xref + 11 + 20 * id, 10))
                Assert.StartsWith(id & " 0 obj", pdf.Substring(offset))
            Next

            ' At 72 dpi one point is one pixel, so the 200 x 100 page renders as a 200 x 100 image
            ' in top-down pixel coordinates.
            Dim p = Process.Start(New ProcessStartInfo("pdftoppm", "-png -r 72 -singlefile lines.pdf page") With {
                .WorkingDirectory = dir, .UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Using bmp As New Bitmap(Path.Combine(dir, "page.png"))
                Assert.Equal(200, bmp.Width)
                Assert.Equal(100, bmp.Height)
                ' Pixel (50, y) sits on each red line, (100, 40) on the blue vertical line, and
                ' (50, 40) between the red lines where nothing is drawn.
                For Each y In {20, 60}
                    Dim red = bmp.GetPixel(50, y)
                    Assert.True(red.R > 200 AndAlso red.G < 60 AndAlso red.B < 60, red.ToString())
                Next
                Dim blue = bmp.GetPixel(100, 40)
                Assert.True(blue.B > 200 AndAlso blue.R < 60, blue.ToString())
                Dim blank = bmp.GetPixel(50, 40)
                Assert.True(blank.R > 240 AndAlso blank.G > 240 AndAlso blank.B > 240, blank.ToString())
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ContentFlipsYAndWritesOnlyChangedColourAndWidth()
        Dim dict As String = Nothing
        Dim content = StreamData(Bytes(Drawing(False)), dict).Replace(vbCr, "")
        Assert.DoesNotContain("/Filter", dict)
        ' PDF's y axis points up, so with a page height of 100, y 20 becomes 80 and y 60 becomes
        ' 40. The colour and width are written once, because the second red line changes neither.
        Assert.Contains("1 0 0 RG" & vbLf & "4 w" & vbLf & "10 80 m 190 80 l S" & vbLf & "10 40 m 190 40 l S" & vbLf, content)
        ' The blue line from (100,0) to (100,100) flips to 100 100 m 100 0 l, after a new colour
        ' and width.
        Assert.Contains("0 0 1 RG" & vbLf & "2.5 w" & vbLf & "100 100 m 100 0 l S", content)
    End Sub

    <Fact>
    Public Sub FlateCompressionDeflatesTheContent()
        Dim plainDict As String = Nothing, dict As String = Nothing
        Dim plain = StreamData(Bytes(Drawing(False)), plainDict)
        Dim packed = StreamData(Bytes(Drawing(True)), dict)
        Assert.Contains("/Filter /FlateDecode", dict)
        Dim inflated As New MemoryStream
        ' InflaterInputStream reads the zlib-wrapped Flate data. The inflated bytes must equal the
        ' uncompressed stream exactly.
        Using z As New InflaterInputStream(New MemoryStream(Encoding.GetEncoding(28591).GetBytes(packed)))
            z.CopyTo(inflated)
        End Using
        Assert.Equal(plain, Encoding.GetEncoding(28591).GetString(inflated.ToArray()))
    End Sub
End Class
