' Shared helpers for building and sending MIME messages. They produce base64 text and boundary and
' message-ID strings, look up content types in the registry, and send a file, stream or string to
' an ISMTPTransport as raw, base64 or quoted-printable text. Each file variant opens the file,
' hands the stream to the matching stream variant, and wraps any failure in SMTPInnerException.
' Each stream variant first rewinds to position 0, so a stream that was already read can be passed
' in.
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports MimeVex.Mail.Smtp
Namespace Mail.Message.Build
Public Class Utils

    ''' <summary>
    ''' Encodes the string's ASCII bytes; characters outside ASCII become "?" before encoding, so
    ''' "é" is sent as the base64 of "?".
    ''' </summary>
    Public Shared Function base64(ByVal toEncode As String) As String
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(toEncode)
        Return Convert.ToBase64String(bytes)
    End Function


    ''' <summary>
    ''' Each call gives a new value: the fixed prefix, a GUID with its dashes turned into
    ''' underscores, then id.
    ''' </summary>
    Public Shared Function createBoundary(ByVal id As String) As String
        Dim guid As Guid = System.Guid.NewGuid()
        Return ("------=_NextPart_" & guid.ToString().Replace("-", "_") & id)
    End Function


    ''' <summary>
    ''' The 32 hex digits of a new GUID without dashes, followed by id.
    ''' </summary>
    Public Shared Function createMessageID(ByVal id As String) As String
        Return (Guid.NewGuid().ToString().Replace("-", "") & id)
    End Function


    ''' <summary>
    ''' Looks up the file extension, dot included, under HKEY_CLASSES_ROOT and returns its "Content
    ''' Type" value; "a.pdf" checks the ".pdf" key. No dot, no key or no value gives
    ''' application/octet-stream, and any exception, including one from a Nothing name, gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function guessContentType(ByVal name As String) As String
        Dim key As String = "application/octet-stream"
        Try
            Dim index As Integer = name.LastIndexOf(".")
            If (index <> -1) Then
                Dim suffix As String = name.Substring(index)
                Dim subKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(suffix)
                If (subKey Is Nothing) Then
                    Return key
                End If
                Dim value As String = DirectCast(subKey.GetValue("Content Type"), String)
                If (value Is Nothing) Then
                    Return key
                End If
                key = value
            End If
        Catch
            key = Nothing
        End Try
        Return key
    End Function


    ''' <summary>
    ''' Lower-case hex: 61 gives "=3d", unlike the upper-case form that sendQpLine writes.
    ''' </summary>
    Public Shared Function qpChar(ByVal c As Integer) As String
        Return ("=" & c.ToString("x2"))
    End Function


    ''' <summary>
    ''' Wraps any open or send failure in SMTPInnerException with the file name; the Using block
    ''' closes the file either way.
    ''' </summary>
    Public Shared Function sendBase64File(ByVal name As String, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        Dim l As Long
        Try
            Using stream As Stream = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                l = sendBase64Stream(stream, proto, deleg, out_param, param)
            End Using
        Catch ex As Exception
            Throw New SMTPInnerException("Error sending base64 file: " & name & vbNewLine & ex.ToString(), ex)
        End Try
        Return l
    End Function


    Public Shared Function sendBase64Stream(ByVal stream As Stream, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        stream.Position = 0
        ' 57 input bytes encode to exactly 76 base64 characters (57 / 3 × 4), so each chunk is one
        ' full line and only the final chunk can be shorter.
        Dim maxline As Integer = 57
        Dim buf As Byte() = New Byte(maxline - 1) {}
        Try
            Dim s As Integer = 1
            s = stream.Read(buf, 0, maxline)
            Do While (s > 0)
                ' Each chunk is encoded on its own; because 57 is a multiple of 3, padding can
                ' only appear on the last line.
                proto.send(Convert.ToBase64String(buf, 0, s), False)
                proto.send(vbNewLine, False)
                s = stream.Read(buf, 0, maxline)
            Loop
            Return 0
        Catch ex As Exception
            Throw New SMTPInnerException("Error sending base64 file." & vbNewLine & ex.ToString(), ex)
        End Try
    End Function


    Public Shared Function sendBase64String(ByVal str As String, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long, ByVal encoding As Encoding) As Long
        ' The string is turned into bytes first and sent in 75-byte chunks, each base64-encoded
        ' separately as 100 characters plus a line break; 160 bytes go out as chunks of 75, 75 and
        ' 10.
        Dim maxline As Integer = 75
        Dim buf As Byte() = encoding.GetBytes(str)
        Dim len As Integer = buf.Length
        Dim cur As Integer = 0
        Do While (len > 0)
            If (len < maxline) Then
                maxline = len
            End If
            proto.send(Convert.ToBase64String(buf, cur, maxline), False)
            proto.send(vbNewLine, False)
            len -= maxline
            cur += maxline
        Loop
        ' Returns the character count of str, not the number of bytes sent.
        Return str.Length
    End Function


    ''' <summary>
    ''' Copies the file unencoded through sendStream and always closes it in Finally.
    ''' </summary>
    Public Shared Function sendFile(ByVal name As String, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        Dim stream As Stream = Nothing
        Try
            stream = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return sendStream(stream, proto, deleg, out_param, param)
        Catch ex As Exception
            Throw New SMTPInnerException("Error reading file: " & name, ex)
        Finally
            If (stream IsNot Nothing) Then
                stream.Close()
            End If
        End Try
    End Function


    Public Shared Function sendQpFile(ByVal name As String, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        Dim l As Long
        Try
            Using stream As Stream = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                l = sendQpStream(stream, proto, deleg, out_param, param)
            End Using
        Catch ex As Exception
            Throw New SMTPInnerException("Error sending quoted-printable file: " & name & vbNewLine & ex.ToString(), ex)
        End Try
        Return l
    End Function


    ''' <summary>
    ''' Bytes for '=' (61), control bytes below 32 and bytes above 127 become =XX in upper-case hex,
    ''' for example "a=b" becomes "a=3Db"; a "." starting a line becomes =2E so it cannot end DATA.
    ''' Lines longer than 76 characters get soft breaks ("=" CRLF), never inside an =XX. Every line
    ''' is sent followed by CRLF.
    ''' </summary>
    Private Shared Sub sendQpLine(ByVal line As String, ByVal proto As ISMTPTransport, ByVal encoding As Encoding)
        Dim buf As Byte() = encoding.GetBytes(line)
        Dim s As New StringBuilder
        Dim col As Integer = 0
        For i As Integer = 0 To buf.Length - 1
            Dim b As Byte = buf(i)
            Dim piece As String
            ' CR and LF count as control bytes, but line breaks never reach this point because
            ' every caller splits its input with ReadLine.
            If (b = 61) OrElse (b < 32) OrElse (b > 127) OrElse (col = 0 AndAlso b = 46) Then
                Dim i32 As Integer = Convert.ToInt32(b)
                piece = "=" & i32.ToString("X2")
            Else
                ' Bytes 32 to 127 map to the same character code, so ChrW keeps them as written.
                piece = ChrW(b)
            End If
            ' Breaking whenever a piece would pass column 75 leaves room for the trailing "=". At
            ' column 74, for example, a "=3D" piece (3 characters) moves to the next line.
            If col + piece.Length > 75 Then
                s.Append("=" & vbNewLine)
                col = 0
                ' After a soft break the piece starts a new line, so a literal "." is escaped here
                ' as well.
                If b = 46 Then piece = "=2E"
            End If
            s.Append(piece)
            col += piece.Length
        Next
        proto.send(s.ToString() & vbNewLine, False)
    End Sub


    Public Shared Function sendQpStream(ByVal stream As Stream, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        Dim l As Long
        Try
            stream.Position = 0
            ' The stream is read as KOI8-R text, and each line is turned back into KOI8-R bytes
            ' for escaping.
            Dim encoding As Encoding = System.Text.Encoding.GetEncoding("KOI8-R")
            Dim sr As New StreamReader(stream, encoding)
            Do
                ' ReadLine drops CR, LF or CRLF, and sendQpLine appends vbNewLine, so every line
                ' leaves as CRLF.
                Dim line As String = sr.ReadLine()
                If (line Is Nothing) Then
                    Exit Do
                End If
                sendQpLine(line, proto, encoding)
            Loop
            ' An extra line break follows the last line.
            proto.send(vbNewLine, False)
            l = 0
        Catch e As Exception
            Throw New SMTPInnerException("Error sending quoted-printable file." & vbNewLine & e.ToString(), e)
        End Try
        Return l
    End Function

    ''' <summary>
    ''' Works like sendQpStream but takes a string and escapes it with the caller's encoding instead
    ''' of KOI8-R.
    ''' </summary>
    Public Shared Function sendQpString(ByVal str As String, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long, ByVal encoding As Encoding) As Long
        Dim sr As New StringReader(str)
        Do
            Dim line As String = sr.ReadLine()
            If (line Is Nothing) Then
                Exit Do
            End If
            sendQpLine(line, proto, encoding)
        Loop
        proto.send(vbNewLine, False)
        Return 0
    End Function


    Public Shared Function sendStream(ByVal stream As Stream, ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef out_param As Long, ByVal param As Long) As Long
        stream.Position = 0
        Dim bufSize As Integer = 3072
        ' VB array bounds are inclusive, so the array has bufSize + 1 elements, but only bufSize
        ' bytes are read at a time.
        Dim buf As Byte() = New Byte(bufSize) {}
        Dim bytes As Integer = 0
        Dim read As Integer = 0
        Try
            proto.Flush()
            read = 1
            ' A "." at the start of a line is doubled so that it cannot end DATA.
            Dim lineStart As Boolean = True
            ' Reused for each block: SetLength(0) empties it, and because GetBuffer can be longer
            ' than the data, the length is passed explicitly.
            Dim out As New MemoryStream
            ' The final pass reads 0 bytes and sends an empty buffer before the loop ends.
            Do While (read > 0)
                read = stream.Read(buf, 0, bufSize)
                bytes += read
                out.SetLength(0)
                For i As Integer = 0 To read - 1
                    ' lineStart carries across blocks, so a dot right after an LF that ended the
                    ' previous block is still doubled; "a", LF, ".b" is sent as "a", LF, "..b".
                    If lineStart AndAlso buf(i) = 46 Then out.WriteByte(46)
                    out.WriteByte(buf(i))
                    lineStart = (buf(i) = 10)
                Next
                proto.send(out.GetBuffer(), CInt(out.Length))
            Loop
            Return 0
        Catch ex As Exception
            Throw New SMTPInnerException("Error reading from stream.", ex)
        End Try
    End Function


    ''' <summary>
    ''' Removes each "(...)" span and then trims, so "a@b (note)" gives "a@b". An unmatched "(" ends
    ''' the scan and stays in the text, and Nothing gives "".
    ''' </summary>
    Public Shared Function trim(ByVal str As String) As String
        If (str Is Nothing) Then
            Return ""
        End If
        Dim ii As Integer = str.IndexOf("(")
        Do While (ii <> -1)
            Dim jj As Integer = str.IndexOf(")", ii)
            If (jj = -1) Then
                Exit Do
            End If
            str = str.Remove(ii, ((jj - ii) + 1))
            ii = str.IndexOf("(")
        Loop
        Return (str.Trim())
    End Function
End Class
End Namespace
