Imports System.IO
Imports System.Text

Namespace Mail.Message.Parse
    Friend Class EncodingUtils
        ''' <summary>
        ''' Decodes RFC 2047 encoded words; whitespace between two encoded words is dropped.
        ''' </summary>
        Public Shared Function unMime(ByVal str As String) As String
            If str Is Nothing Then Return Nothing
            ' Nothing stays Nothing. Any other string is passed to the IMAP parameter decoder.
            Return MimeVex.Mail.Imap.IMAP.decodeParameter(str)
        End Function

        Public Shared Function qpCopy(ByVal out As Stream, ByVal [in] As Stream, ByVal length As Long) As Long
            ' This wrapper adds no logic. The return value is whatever StreamUtils.qpCopy returns.
            Return MimeVex.Mail.Imap.StreamUtils.qpCopy(out, [in], length)
        End Function
    End Class

    Friend Class UUDecoder
        ''' <summary>
        ''' Decodes uuencoded lines from input until the "end" line or length bytes were read.
        ''' </summary>
        Public Shared Sub a(ByVal input As Stream, ByVal output As Stream, ByVal length As Long)
            ' line gathers the raw bytes of the current line until an LF arrives. read counts the
            ' bytes taken from input so the loop stops at length.
            Dim line As New MemoryStream
            Dim read As Long = 0
            Do While read < length
                Dim b As Integer = input.ReadByte()
                If b = -1 Then Exit Do
                read += 1
                If b <> 10 Then
                    line.WriteByte(CByte(b))
                    ' When the length limit is reached without an LF, execution falls through, so
                    ' the last unterminated line is still decoded.
                    If read < length Then Continue Do
                End If
                Dim l As String = Encoding.ASCII.GetString(line.ToArray()).TrimEnd(ControlChars.Cr)
                line.SetLength(0)
                If l.StartsWith("end") Then Exit Do
                If l.StartsWith("begin ") OrElse l.Length = 0 Then Continue Do
                ' The first character holds the number of bytes on the line. For example, 'M' (77)
                ' gives 77 - 32 = 45, and '`' (96) gives 64 And 63 = 0, so that line writes
                ' nothing.
                Dim n As Integer = (AscW(l.Chars(0)) - 32) And 63
                Dim i As Integer = 1
                Do While n > 0 AndAlso i + 3 < l.Length + 1
                    Dim c(3) As Integer
                    For k As Integer = 0 To 3
                        ' Each character carries 6 bits. Positions past the end of the line count
                        ' as zero.
                        If i + k < l.Length Then c(k) = (AscW(l.Chars(i + k)) - 32) And 63 Else c(k) = 0
                    Next
                    ' Four 6-bit values make 24 bits, which are split into three bytes from high
                    ' to low.
                    Dim bytes() As Integer = {(c(0) << 2) Or (c(1) >> 4), ((c(1) And 15) << 4) Or (c(2) >> 2), ((c(2) And 3) << 6) Or c(3)}
                    For k As Integer = 0 To 2
                        ' n stops output at the count from the line header. For example, with n =
                        ' 1 only the first of the three bytes is written, so the padding in the
                        ' last group is dropped.
                        If n > 0 Then
                            output.WriteByte(CByte(bytes(k) And 255))
                            n -= 1
                        End If
                    Next
                    i += 4
                Loop
            Loop
            output.Flush()
        End Sub
    End Class
End Namespace
