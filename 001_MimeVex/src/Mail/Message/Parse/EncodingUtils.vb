Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Mail.Message.Parse
    Friend Class EncodingUtils
        Private Shared ReadOnly word_ As New Regex("=\?([^?]+)\?([BbQq])\?([^?]*)\?=")

        ''' <summary>
        ''' Decodes RFC 2047 encoded words; whitespace between two encoded words is dropped.
        ''' </summary>
        Public Shared Function unMime(ByVal str As String) As String
            If str Is Nothing Then Return Nothing
            Dim sb As New StringBuilder
            Dim last As Integer = 0
            Dim lastWasWord As Boolean = False
            For Each m As Match In word_.Matches(str)
                Dim between As String = str.Substring(last, m.Index - last)
                If Not (lastWasWord AndAlso between.Trim().Length = 0) Then sb.Append(between)
                sb.Append(decodeWord(m))
                last = m.Index + m.Length
                lastWasWord = True
            Next
            sb.Append(str.Substring(last))
            Return sb.ToString()
        End Function

        Private Shared Function decodeWord(ByVal m As Match) As String
            Try
                Dim charset As String = m.Groups(1).Value
                Dim star As Integer = charset.IndexOf("*"c)
                If star <> -1 Then charset = charset.Substring(0, star)
                Dim enc As Encoding = Encoding.GetEncoding(charset)
                Dim text As String = m.Groups(3).Value
                Dim bytes() As Byte
                If m.Groups(2).Value.ToUpperInvariant() = "B" Then
                    bytes = Convert.FromBase64String(text)
                Else
                    Dim ms As New MemoryStream
                    Dim i As Integer = 0
                    Do While i < text.Length
                        Dim c As Char = text.Chars(i)
                        If c = "_"c Then
                            ms.WriteByte(32)
                        ElseIf c = "="c AndAlso i + 2 < text.Length Then
                            ms.WriteByte(Convert.ToByte(text.Substring(i + 1, 2), 16))
                            i += 2
                        Else
                            ms.WriteByte(CByte(AscW(c) And 255))
                        End If
                        i += 1
                    Loop
                    bytes = ms.ToArray()
                End If
                Return enc.GetString(bytes)
            Catch
                Return m.Value
            End Try
        End Function

        Public Shared Function qpCopy(ByVal out As Stream, ByVal [in] As Stream, ByVal length As Long) As Long
            Return MimeVex.Mail.Imap.StreamUtils.qpCopy(out, [in], length)
        End Function
    End Class

    Friend Class UUDecoder
        ''' <summary>
        ''' Decodes uuencoded lines from input until the "end" line or length bytes were read.
        ''' </summary>
        Public Shared Sub a(ByVal input As Stream, ByVal output As Stream, ByVal length As Long)
            Dim line As New MemoryStream
            Dim read As Long = 0
            Do While read < length
                Dim b As Integer = input.ReadByte()
                If b = -1 Then Exit Do
                read += 1
                If b <> 10 Then
                    line.WriteByte(CByte(b))
                    If read < length Then Continue Do
                End If
                Dim l As String = Encoding.ASCII.GetString(line.ToArray()).TrimEnd(ControlChars.Cr)
                line.SetLength(0)
                If l.StartsWith("end") Then Exit Do
                If l.StartsWith("begin ") OrElse l.Length = 0 Then Continue Do
                Dim n As Integer = (AscW(l.Chars(0)) - 32) And 63
                Dim i As Integer = 1
                Do While n > 0 AndAlso i + 3 < l.Length + 1
                    Dim c(3) As Integer
                    For k As Integer = 0 To 3
                        If i + k < l.Length Then c(k) = (AscW(l.Chars(i + k)) - 32) And 63 Else c(k) = 0
                    Next
                    Dim bytes() As Integer = {(c(0) << 2) Or (c(1) >> 4), ((c(1) And 15) << 4) Or (c(2) >> 2), ((c(2) And 3) << 6) Or c(3)}
                    For k As Integer = 0 To 2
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
