Imports System.IO
Imports System.Text

Namespace Common.SmartPdf
''' <summary>
''' A PDF 1.4 file of pages; with FlateCompression the content streams are deflated.
''' </summary>
Public Class PdfDocument

    Public FlateCompression As Boolean
    Public Pages As ArrayList

    Public Sub New()
        Pages = New ArrayList
    End Sub

    Public Sub Save(ByVal Path As String)
        Using fs As New FileStream(Path, FileMode.Create, FileAccess.Write)
            Save(fs)
        End Using
    End Sub

    ''' <summary>
    ''' Objects are 1 the catalog, 2 the pages tree, then each page followed by its streams.
    ''' The file is built in memory, so the target stream need not be seekable.
    ''' </summary>
    Public Sub Save(ByVal Stream As Stream)
        Dim ms As New MemoryStream
        Dim sw As New StreamWriter(ms, New ASCIIEncoding)
        Dim offsets As New List(Of Long)
        Dim id As Integer = 2
        For Each p As PdfPage In Pages
            id += 1
            p.ID = id
            p.PdfDocument = Me
            For Each s As PdfStream In p.PdfStreams
                id += 1
                s.ID = id
                s.PdfDocument = Me
            Next
        Next

        sw.WriteLine("%PDF-1.4")
        sw.Flush()
        offsets.Add(ms.Position)
        sw.WriteLine("1 0 obj")
        sw.WriteLine("<</Type /Catalog /Pages 2 0 R>>")
        sw.WriteLine("endobj")
        sw.Flush()
        offsets.Add(ms.Position)
        sw.WriteLine("2 0 obj")
        sw.Write("<</Type /Pages /Kids [")
        For Each p As PdfPage In Pages
            sw.Write(p.HeadR)
        Next
        sw.WriteLine("] /Count " & Pages.Count.ToString() & ">>")
        sw.WriteLine("endobj")
        For Each p As PdfPage In Pages
            sw.Flush()
            offsets.Add(ms.Position)
            p.StreamObjectWrite(sw, ms)
            For Each s As PdfStream In p.PdfStreams
                sw.Flush()
                offsets.Add(ms.Position)
                s.StreamObjectWrite(sw, ms)
            Next
        Next

        ' Each xref entry is exactly 20 bytes, so the line end is written as CR LF.
        sw.Flush()
        Dim xref As Long = ms.Position
        sw.Write("xref" & vbCrLf & "0 " & (offsets.Count + 1).ToString() & vbCrLf)
        sw.Write("0000000000 65535 f" & vbCrLf)
        For Each offset As Long In offsets
            sw.Write(offset.ToString("0000000000") & " 00000 n" & vbCrLf)
        Next
        sw.WriteLine("trailer")
        sw.WriteLine("<</Size " & (offsets.Count + 1).ToString() & " /Root 1 0 R>>")
        sw.WriteLine("startxref")
        sw.WriteLine(xref.ToString())
        sw.Write("%%EOF")
        sw.Flush()
        ms.WriteTo(Stream)
    End Sub
End Class
End Namespace
