' Builds one page's PDF content stream object. Elements in StreamObjectElements are rendered
' through a PdfStreamWriter into a memory buffer, which is Flate-compressed when the document asks
' for it. The buffer is then written out as an indirect object: a dictionary with /Length, then
' the raw bytes between stream and endstream. The page height is captured at construction so that
' elements can flip their Y coordinates.
Imports MimeVex.Common.SmartPdf
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

Namespace Common.SmartPdf
Public Class PdfStream
    Inherits PdfObject

    Public StreamObjectElements As ArrayList
    Private pageHeight As Double
    Public Sub New(ByVal PdfPage As PdfPage)
        pageHeight = PdfPage.Height
        StreamObjectElements = New ArrayList
    End Sub

    ''' <summary>
    '''     写入PdfStream对象
    ''' </summary>
    Friend Overrides Sub StreamObjectWrite(ByVal sw As System.IO.StreamWriter, ByVal stream As System.IO.Stream)
        Dim ms As New MemoryStream
        Dim oStream As Stream
        If Me.PdfDocument.FlateCompression Then
            ' The deflater writes its compressed output into ms, so ms ends up holding the final
            ' bytes in either mode.
            oStream = New DeflaterOutputStream(ms)
        Else
            oStream = ms
        End If
        Dim osw As New StreamWriter(oStream)

        Dim oPdfStreamWriter As New PdfStreamWriter(oStream, pageHeight)
        Dim ose As PdfStreamElement

        For Each ose In StreamObjectElements
            oPdfStreamWriter.Write(ose)
        Next
        oPdfStreamWriter.Finish()

        oStream.Flush()
        ' Finish pushes the deflater's remaining compressed data into ms before the length and
        ' bytes are used. A plain memory stream needs no such step.
        If Not TypeOf oStream Is MemoryStream Then
            CType(oStream, DeflaterOutputStream).Finish()
        End If

        sw.WriteLine(HeadObj)
        sw.Write("<<")
        If Me.PdfDocument.FlateCompression Then
            sw.Write("/Filter /FlateDecode")
        End If
        sw.Write("/Length ")
        sw.Write(oStream.Length)
        sw.WriteLine(">>")

        sw.WriteLine("stream")
        ' sw must be flushed before ms is copied, so that the header text precedes the stream
        ' bytes in the shared underlying stream.
        sw.Flush()
        ms.WriteTo(stream)
        sw.WriteLine()
        sw.WriteLine("endstream")
        sw.WriteLine("endobj")
        sw.Flush()
    End Sub
End Class
End Namespace
