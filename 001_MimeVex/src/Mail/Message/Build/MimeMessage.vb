Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports MimeVex.Mail.Smtp

Namespace Mail.Message.Build
    ''' <summary>
    ''' Message as it is written out: headers, then one body part, multipart/alternative bodies
    ''' (plain first), inside multipart/related when Content-ID items exist, inside multipart/mixed
    ''' when attachments exist.
    ''' </summary>
    Friend Class MimeMessage
        ''' <summary>
        ''' Only one entry is read: WriteHeaders takes the sender from from_.Current, which writeAll
        ''' positions with Reset and MoveNext.
        ''' </summary>
        Private from_ As New AddresseeCollection
        ''' <summary>
        ''' Entries are read as Addressee; To and CC entries reach the headers, and BCC entries are
        ''' not written into any header.
        ''' </summary>
        Private recipients_ As New ToCollection
        Private bodyParts_ As New MimePartBodyCollection
        ''' <summary>
        ''' Holds inline Content-ID items and attachments together; plan separates them by the
        ''' FlagCID bit.
        ''' </summary>
        Private attachments_ As New MimePartItemCollection
        ''' <summary>
        ''' Sent verbatim before the Date header; Nothing or an empty string means nothing is sent.
        ''' </summary>
        Private customHeaders_ As String = ""
        Private subject_ As String
        Private priority_ As String
        Private replyTo_ As String
        Private returnReceiptTo_ As String
        ''' <summary>
        ''' May be set to Nothing, and each use falls back differently: encodeWord falls back to
        ''' UTF-8, while charsetName and writeBodyContent fall back to Encoding.Default.
        ''' </summary>
        Private charset_ As Encoding = Encoding.Default
        Private options_ As OptionFlags = OptionFlags.None
        Private zipAttachments_ As Boolean = False
        Private zipFilename_ As String = "zippedAttachment.zip"

        ' Filled by WriteHeaders for WriteBody.
        Private bodies_ As List(Of MimePartBody)
        Private related_ As List(Of MimePartItem)
        Private mixed_ As List(Of MimePartItem)
        ''' <summary>
        ''' Keyed by "mixed", "related" and "alternative"; plan fills all three on every run, even
        ''' for kinds the message does not use.
        ''' </summary>
        Private boundaries_ As New Dictionary(Of String, String)

        Public Sub New()
        End Sub

#Region "Properties"
        Public ReadOnly Property From() As AddresseeCollection
            Get
                Return from_
            End Get
        End Property
        Public ReadOnly Property Recipients() As ToCollection
            Get
                Return recipients_
            End Get
        End Property
        Public ReadOnly Property BodyParts() As MimePartBodyCollection
            Get
                Return bodyParts_
            End Get
        End Property
        Public ReadOnly Property Attachments() As MimePartItemCollection
            Get
                Return attachments_
            End Get
        End Property
        ''' <summary>Ready header lines, each ending in CRLF.</summary>
        Public Property CustomHeaders() As String
            Get
                Return customHeaders_
            End Get
            Set(ByVal value As String)
                customHeaders_ = value
            End Set
        End Property
        Public Property Subject() As String
            Get
                Return subject_
            End Get
            Set(ByVal value As String)
                subject_ = value
            End Set
        End Property
        Public Property Priority() As String
            Get
                Return priority_
            End Get
            Set(ByVal value As String)
                priority_ = value
            End Set
        End Property
        Public Property ReplyTo() As String
            Get
                Return replyTo_
            End Get
            Set(ByVal value As String)
                replyTo_ = value
            End Set
        End Property
        Public Property ReturnReceiptTo() As String
            Get
                Return returnReceiptTo_
            End Get
            Set(ByVal value As String)
                returnReceiptTo_ = value
            End Set
        End Property
        Public Property CharsetEncoding() As Encoding
            Get
                Return charset_
            End Get
            Set(ByVal value As Encoding)
                charset_ = value
            End Set
        End Property
        Public Property Options() As OptionFlags
            Get
                Return options_
            End Get
            Set(ByVal value As OptionFlags)
                options_ = value
            End Set
        End Property
        Public Property ZipAttachments() As Boolean
            Get
                Return zipAttachments_
            End Get
            Set(ByVal value As Boolean)
                zipAttachments_ = value
            End Set
        End Property
        Public Property ZipFilename() As String
            Get
                Return zipFilename_
            End Get
            Set(ByVal value As String)
                zipFilename_ = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Reads an HTML file as a text/html body. With EmbedImages, images on local paths become
        ''' inline items and their src a "cid:" reference.
        ''' </summary>
        Public Sub importHTML(ByVal fileName As String, ByVal flags As ImportBodyFlags, ByVal encoding As Encoding)
            Dim html As String
            Try
                ' Any failure, including a missing file or a bad path, surfaces as FileIOException
                ' with the original exception kept as the inner one.
                html = File.ReadAllText(fileName, encoding)
            Catch e As Exception
                Throw New FileIOException("Error opening file.", e)
            End Try
            If (flags And ImportBodyFlags.EmbedImages) <> 0 Then
                ' Relative src values are resolved against the folder of the HTML file, not
                ' against the current directory.
                Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(fileName))
                ' Counter captured by the lambda, so each embedded image gets a distinct suffix:
                ' the first uses "@image1", the second "@image2", and so on.
                Dim n As Integer = 0
                ' Group 1 keeps the src= prefix with its spacing; group 2 or group 3 holds a
                ' double-quoted or single-quoted value, and only one of them matches. Unquoted src
                ' values do not match and stay as they are.
                Dim src As New Regex("(\bsrc\s*=\s*)(?:""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
                html = src.Replace(html, Function(m As Match) As String
                                             Dim url As String = m.Groups(2).Value & m.Groups(3).Value
                                             ' Empty values and any value containing a colon stay
                                             ' unchanged unless they start with file:. This covers
                                             ' http: and data: URLs, and also drive paths such as
                                             ' C:\pics\a.png.
                                             If url.Length = 0 OrElse url.Contains(":") AndAlso Not url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then Return m.Value
                                             Dim local As String = url
                                             ' A file: URL becomes a local path; if that path is
                                             ' absolute, Path.Combine below returns it as is and
                                             ' ignores dir.
                                             If local.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then local = New Uri(local).LocalPath
                                             ' Percent escapes are decoded and backslashes become
                                             ' the platform separator; for example, img%20a.png
                                             ' resolves to "img a.png" inside dir.
                                             local = Path.Combine(dir, Uri.UnescapeDataString(local).Replace("\"c, Path.DirectorySeparatorChar))
                                             ' A missing file keeps its original src, so only
                                             ' images that exist now become cid references.
                                             If Not File.Exists(local) Then Return m.Value
                                             n += 1
                                             Dim item As New MimePartItem
                                             item.Data = local
                                             item.ContentID = Utils.createMessageID("@image" & n.ToString())
                                             ' The file is read only when the message is written,
                                             ' so it must still exist then. FlagCID routes the
                                             ' item into multipart/related, and FlagInline makes
                                             ' its disposition inline.
                                             item.Options = MimePartOptions.FlagFile Or MimePartOptions.FlagCID Or MimePartOptions.FlagInline
                                             item.Encoding = AttachmentEncoding.Base64
                                             attachments_.Add(item)
                                             ' The whole match is rebuilt with double quotes, so
                                             ' src='a.png' becomes src="cid:" followed by the new
                                             ' Content-ID and a closing quote.
                                             Return m.Groups(1).Value & """cid:" & item.ContentID & """"
                                         End Function)
            End If
            ' The HTML body is appended after any bodies already added. It always uses
            ' quoted-printable and the charset the file was read with. Order matters because
            ' alternative parts are written in list order.
            Dim part As New MimePartBody
            part.Data = html
            part.ContentType = "text/html"
            part.CharsetEncoding = encoding
            part.Encoding = AttachmentEncoding.QuotedPrintable
            bodyParts_.Add(part)
        End Sub

#Region "Writing"
        Private Shared Function isAscii(ByVal s As String) As Boolean
            For Each c As Char In s
                ' Only printable ASCII plus tab passes; DEL (127), characters above it, and
                ' controls such as CR and LF make the string count as non-ASCII.
                If AscW(c) > 126 OrElse (AscW(c) < 32 AndAlso c <> ControlChars.Tab) Then Return False
            Next
            Return True
        End Function

        ' RFC 2047 B encoding of text that is not plain ASCII.
        Private Function encodeWord(ByVal s As String) As String
            ' Nothing yields an empty string, so a missing subject still produces an empty Subject
            ' header.
            If s Is Nothing Then Return ""
            If isAscii(s) Then Return s
            Dim enc As Encoding = charset_
            If enc Is Nothing Then enc = Encoding.UTF8
            ' The whole string becomes a single encoded word, however long. For example, "Grüße"
            ' in UTF-8 becomes =?utf-8?B?R3LDvMOfZQ==?=.
            Return "=?" & enc.WebName & "?B?" & Convert.ToBase64String(enc.GetBytes(s)) & "?="
        End Function

        Private Function formatAddress(ByVal email As String, ByVal name As String) As String
            ' With no name, only <email> is written. An ASCII name is quoted, with inner double
            ' quotes turned into single ones, so Sales "EU" gives "Sales 'EU'" <email>. Any other
            ' name becomes an unquoted encoded word.
            If name Is Nothing OrElse name.Length = 0 Then Return "<" & email & ">"
            If isAscii(name) Then Return """" & name.Replace("""", "'") & """ <" & email & ">"
            Return encodeWord(name) & " <" & email & ">"
        End Function

        Private Shared Sub writeLine(ByVal proto As ISMTPTransport, ByVal line As String)
            ' Header lines end in CRLF through this helper; raw header strings sent directly with
            ' proto.send get nothing appended, so they must already end in CRLF.
            proto.send(line & ControlChars.CrLf, False)
        End Sub

        Private Function charsetName() As String
            If charset_ Is Nothing Then Return Encoding.Default.WebName
            Return charset_.WebName
        End Function

        ' Splits the parts into bodies, related (Content-ID) and mixed (attachment) items, zipping
        ' the attachments when asked, and picks the boundaries.
        Private Sub plan()
            bodies_ = New List(Of MimePartBody)
            related_ = New List(Of MimePartItem)
            mixed_ = New List(Of MimePartItem)
            bodyParts_.Reset()
            For Each b As MimePartBody In bodyParts_
                bodies_.Add(b)
            Next
            attachments_.Reset()
            For Each a As MimePartItem In attachments_
                ' The FlagCID bit alone decides the group: Content-ID items go to related even
                ' when they are not inline, and everything else goes to mixed.
                If (a.Options And MimePartOptions.FlagCID) <> 0 Then
                    related_.Add(a)
                Else
                    mixed_.Add(a)
                End If
            Next
            ' With no body at all, an empty text/plain body is added, so the single-body and
            ' related paths can always read bodies_(0).
            If bodies_.Count = 0 Then
                Dim empty As New MimePartBody
                empty.Data = ""
                empty.ContentType = "text/plain"
                empty.CharsetEncoding = charset_
                bodies_.Add(empty)
            End If
            ' Zipping replaces every mixed item with one in-memory stream item. Related items are
            ' never zipped. The zipped sources are read during plan, so their files and streams
            ' must be ready at that point.
            If zipAttachments_ AndAlso mixed_.Count > 0 Then
                Dim zip As New MimePartItem
                zip.Stream = zipItems(mixed_)
                zip.DisplayName = zipFilename_
                zip.ContentType = "application/zip"
                zip.Options = MimePartOptions.FlagStream Or MimePartOptions.FlagAttachment
                zip.Encoding = AttachmentEncoding.Base64
                mixed_.Clear()
                mixed_.Add(zip)
            End If
            boundaries_.Clear()
            ' A fresh boundary per kind is made on each plan run, so headers and body must be
            ' written from the same run; re-planning between WriteHeaders and WriteBody would give
            ' the body other boundaries.
            For Each kind As String In New String() {"mixed", "related", "alternative"}
                boundaries_(kind) = Utils.createBoundary("_" & kind)
            Next
        End Sub

        Private Shared Function itemName(ByVal item As MimePartItem) As String
            ' Picks the name in this order: a non-empty DisplayName, then the file-name part of
            ' Data, then the literal "attachment". The zip item built by plan always has its
            ' DisplayName set.
            If item.DisplayName IsNot Nothing AndAlso item.DisplayName.Length > 0 Then Return item.DisplayName
            If item.Data IsNot Nothing Then Return Path.GetFileName(item.Data)
            Return "attachment"
        End Function

        Private Function zipItems(ByVal items As List(Of MimePartItem)) As Stream
            Dim ms As New MemoryStream
            Dim zos As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(ms)
            ' Keeps Close below from closing the MemoryStream, so it can still be rewound and
            ' returned.
            zos.IsStreamOwner = False
            For Each item As MimePartItem In items
                zos.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(itemName(item)))
                If (item.Options And MimePartOptions.FlagStream) <> 0 Then
                    ' Stream items are rewound to 0 before copying, which needs a seekable stream;
                    ' the source is left positioned at its end.
                    item.Stream.Position = 0
                    item.Stream.CopyTo(zos)
                Else
                    ' FileShare.ReadWrite lets a file that another process holds open for writing
                    ' still be read here.
                    Using fs As New FileStream(item.Data, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        fs.CopyTo(zos)
                    End Using
                End If
                zos.CloseEntry()
            Next
            ' Finish writes the zip central directory; Close then ends the zip stream while ms
            ' stays open.
            zos.Finish()
            zos.Close()
            ' Rewinds ms so the base64 sender reads the archive from its start.
            ms.Position = 0
            Return ms
        End Function

        ' The outermost part's kind: mixed, related, alternative or "" for a single body.
        Private Function topKind(ByVal level As Integer) As String
            ' The nesting order is fixed as mixed, then related, then alternative, and level is
            ' the depth to start at. With attachments, cid images and two bodies, levels 0 to 3
            ' give mixed, related, alternative and "". Without attachments, level 0 goes straight
            ' to related.
            If level <= 0 AndAlso mixed_.Count > 0 Then Return "mixed"
            If level <= 1 AndAlso related_.Count > 0 Then Return "related"
            If level <= 2 AndAlso bodies_.Count > 1 Then Return "alternative"
            Return ""
        End Function

        Private Shared Function levelOf(ByVal kind As String) As Integer
            Select Case kind
                Case "mixed" : Return 0
                Case "related" : Return 1
                Case "alternative" : Return 2
            End Select
            ' Any other kind maps to 3, the level at which topKind only returns "".
            Return 3
        End Function

        Private Sub writeContentType(ByVal proto As ISMTPTransport, ByVal kind As String)
            If kind.Length = 0 Then
                ' With no multipart wrapper, the single body's own Content-Type and
                ' transfer-encoding lines are written here.
                writeBodyHeaders(proto, bodies_(0))
            Else
                Dim extra As String = ""
                ' The related part names its root type: multipart/alternative when several bodies
                ' exist, otherwise the first body's content type, such as text/html.
                If kind = "related" Then extra = ";" & ControlChars.CrLf & vbTab & "type=""" & If(bodies_.Count > 1, "multipart/alternative", bodies_(0).ContentType) & """"
                ' The boundary parameter goes on a folded continuation line starting with a tab.
                writeLine(proto, "Content-Type: multipart/" & kind & ";" & ControlChars.CrLf & vbTab & "boundary=""" & boundaries_(kind) & """" & extra)
            End If
        End Sub

        Private Sub writeBodyHeaders(ByVal proto As ISMTPTransport, ByVal part As MimePartBody)
            Dim cs As String = charsetName()
            ' A charset set on the part overrides the message charset.
            If part.CharsetEncoding IsNot Nothing Then cs = part.CharsetEncoding.WebName
            writeLine(proto, "Content-Type: " & part.ContentType & "; charset=""" & cs & """")
            If part.Encoding = AttachmentEncoding.Base64 Then
                writeLine(proto, "Content-Transfer-Encoding: base64")
            Else
                writeLine(proto, "Content-Transfer-Encoding: quoted-printable")
            End If
            ' Part headers are sent raw after the generated lines, so each must already end in
            ' CRLF.
            If part.Headers IsNot Nothing AndAlso part.Headers.Length > 0 Then proto.send(part.Headers, False)
        End Sub

        ''' <summary>
        ''' Writes the message headers, custom headers first, ending with the top Content-Type.
        ''' </summary>
        Public Sub WriteHeaders(ByVal proto As ISMTPTransport, ByVal deleg As Object)
            plan()
            ' Custom headers come first, so they appear above Date, From and the other generated
            ' headers.
            If customHeaders_ IsNot Nothing AndAlso customHeaders_.Length > 0 Then proto.send(customHeaders_, False)
            Dim now As DateTime = DateTime.Now
            Dim offset As TimeSpan = TimeZoneInfo.Local.GetUtcOffset(now)
            ' Builds the zone as a sign plus hhmm. An offset of -5:30 gives -0530, and +1:00 gives
            ' +0100. Math.Abs strips the component signs because the sign is written once in
            ' front.
            Dim zone As String = If(offset < TimeSpan.Zero, "-", "+") & Math.Abs(offset.Hours).ToString("00") & Math.Abs(offset.Minutes).ToString("00")
            ' The invariant culture keeps day and month names in English whatever the local
            ' culture is.
            writeLine(proto, "Date: " & now.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) & zone)
            ' The sender is whatever From entry the cursor is on; WriteHeaders does not move it,
            ' so the caller must position it first, as writeAll does.
            Dim sender As Addressee = DirectCast(from_.Current, Addressee)
            writeLine(proto, "From: " & formatAddress(sender.EmailAddress, sender.Name))
            Dim [to] As New List(Of String)
            Dim cc As New List(Of String)
            recipients_.Reset()
            For Each r As Addressee In recipients_
                ' BCC entries match neither test, so they are left out of the headers.
                If r.Type = AddresseeType.To Then [to].Add(formatAddress(r.EmailAddress, r.Name))
                If r.Type = AddresseeType.CC Then cc.Add(formatAddress(r.EmailAddress, r.Name))
            Next
            ' Several addresses are joined by a comma and a folded CRLF-plus-tab line.
            If [to].Count > 0 Then writeLine(proto, "To: " & String.Join("," & ControlChars.CrLf & vbTab, [to].ToArray()))
            If cc.Count > 0 Then writeLine(proto, "Cc: " & String.Join("," & ControlChars.CrLf & vbTab, cc.ToArray()))
            ' Reply-To and the receipt address are written as given, with no quoting or encoded
            ' words.
            If replyTo_ IsNot Nothing AndAlso replyTo_.Length > 0 Then writeLine(proto, "Reply-To: " & replyTo_)
            writeLine(proto, "Subject: " & encodeWord(subject_))
            If priority_ IsNot Nothing AndAlso priority_.Length > 0 Then writeLine(proto, "X-Priority: " & priority_)
            If returnReceiptTo_ IsNot Nothing AndAlso returnReceiptTo_.Length > 0 Then writeLine(proto, "Disposition-Notification-To: " & returnReceiptTo_)
            Dim host As String = Environment.MachineName
            ' The host is taken after the last @, so a sender user@domain gives an id ending in
            ' @domain; without an @, the machine name is used.
            If sender.EmailAddress IsNot Nothing AndAlso sender.EmailAddress.IndexOf("@"c) <> -1 Then host = sender.EmailAddress.Substring(sender.EmailAddress.LastIndexOf("@"c) + 1)
            writeLine(proto, "Message-ID: <" & Utils.createMessageID("@" & host) & ">")
            writeLine(proto, "MIME-Version: 1.0")
            writeContentType(proto, topKind(0))
            ' The blank line ends the header block, so WriteBody output starts the body.
            writeLine(proto, "")
        End Sub

        ''' <summary>
        ''' Writes the body of the top part; WriteHeaders must have run.
        ''' </summary>
        Public Sub WriteBody(ByVal proto As ISMTPTransport, ByVal deleg As Object, ByRef size As Long, ByVal param As Long)
            ' bodies_ is Nothing only before the first plan run, so a later WriteBody without
            ' WriteHeaders reuses the earlier plan and boundaries.
            If bodies_ Is Nothing Then plan()
            writeContent(proto, deleg, topKind(0), size, param)
        End Sub

        Private Sub writeContent(ByVal proto As ISMTPTransport, ByVal deleg As Object, ByVal kind As String, ByRef size As Long, ByVal param As Long)
            If kind.Length = 0 Then
                writeBodyContent(proto, deleg, bodies_(0), size, param)
                Return
            End If
            Dim boundary As String = boundaries_(kind)
            ' The preamble is ignored by MIME readers; the blank line separates it from the first
            ' boundary.
            writeLine(proto, "This is a multi-part message in MIME format.")
            writeLine(proto, "")
            If kind = "alternative" Then
                ' Each body gets its own boundary and headers in list order, so the plain body
                ' should be added first.
                For Each b As MimePartBody In bodies_
                    writeLine(proto, "--" & boundary)
                    writeBodyHeaders(proto, b)
                    writeLine(proto, "")
                    writeBodyContent(proto, deleg, b, size, param)
                Next
            Else
                ' Non-alternative parts hold one root part first: either the next inner kind, or
                ' the single body when nothing is nested. For example, mixed with one body and no
                ' cid items has inner "", so the root is that body.
                Dim inner As String = topKind(levelOf(kind) + 1)
                writeLine(proto, "--" & boundary)
                writeContentType(proto, inner)
                writeLine(proto, "")
                If inner.Length = 0 Then
                    writeBodyContent(proto, deleg, bodies_(0), size, param)
                Else
                    writeContent(proto, deleg, inner, size, param)
                End If
                ' Mixed wraps the attachments and related wraps the cid items; neither group
                ' appears under the other boundary.
                For Each item As MimePartItem In If(kind = "mixed", mixed_, related_)
                    writeLine(proto, "--" & boundary)
                    writeItem(proto, deleg, item, size, param)
                Next
            End If
            ' The closing delimiter adds a trailing "--" to the boundary of this level only;
            ' nested levels close their own.
            writeLine(proto, "--" & boundary & "--")
            writeLine(proto, "")
        End Sub

        Private Sub writeBodyContent(ByVal proto As ISMTPTransport, ByVal deleg As Object, ByVal part As MimePartBody, ByRef size As Long, ByVal param As Long)
            ' The charset falls back from the part, to the message, to Encoding.Default.
            Dim enc As Encoding = part.CharsetEncoding
            If enc Is Nothing Then enc = charset_
            If enc Is Nothing Then enc = Encoding.Default
            Dim data As String = If(part.Data, "")
            If part.Encoding = AttachmentEncoding.Base64 Then
                Utils.sendBase64String(data, proto, deleg, size, param, enc)
            Else
                Utils.sendQpString(data, proto, deleg, size, param, enc)
            End If
            ' size grows by the character count of the text, not by its encoded length.
            size += data.Length
        End Sub

        Private Sub writeItem(ByVal proto As ISMTPTransport, ByVal deleg As Object, ByVal item As MimePartItem, ByRef size As Long, ByVal param As Long)
            ' The same encoded name fills both name= and filename=; it is an encoded word only
            ' when the name is not plain ASCII.
            Dim name As String = encodeWord(itemName(item))
            Dim type As String = item.ContentType
            ' Without a set content type, one is guessed from the item's name, and
            ' application/octet-stream is used if the guess is Nothing.
            If type Is Nothing OrElse type.Length = 0 Then type = Utils.guessContentType(itemName(item))
            If type Is Nothing Then type = "application/octet-stream"
            writeLine(proto, "Content-Type: " & type & ";" & ControlChars.CrLf & vbTab & "name=""" & name & """")
            If item.Encoding = AttachmentEncoding.Base64 Then
                writeLine(proto, "Content-Transfer-Encoding: base64")
            Else
                writeLine(proto, "Content-Transfer-Encoding: quoted-printable")
            End If
            Dim disposition As String = If((item.Options And MimePartOptions.FlagInline) <> 0, "inline", "attachment")
            writeLine(proto, "Content-Disposition: " & disposition & ";" & ControlChars.CrLf & vbTab & "filename=""" & name & """")
            ' Content-ID is written only for cid items that have an id and whose raw headers do
            ' not already mention Content-ID in any letter case, so no second Content-ID header
            ' appears.
            If (item.Options And MimePartOptions.FlagCID) <> 0 AndAlso item.ContentID IsNot Nothing AndAlso (item.Headers Is Nothing OrElse item.Headers.IndexOf("Content-ID", StringComparison.OrdinalIgnoreCase) = -1) Then
                writeLine(proto, "Content-ID: <" & item.ContentID & ">")
            End If
            If item.Headers IsNot Nothing AndAlso item.Headers.Length > 0 Then proto.send(item.Headers, False)
            writeLine(proto, "")
            ' FlagStream selects the Stream source; otherwise Data is treated as a file path.
            Dim fromStream As Boolean = (item.Options And MimePartOptions.FlagStream) <> 0
            If item.Encoding = AttachmentEncoding.Base64 Then
                If fromStream Then
                    Utils.sendBase64Stream(item.Stream, proto, deleg, size, param)
                Else
                    Utils.sendBase64File(item.Data, proto, deleg, size, param)
                End If
            Else
                If fromStream Then
                    Utils.sendQpStream(item.Stream, proto, deleg, size, param)
                Else
                    Utils.sendQpFile(item.Data, proto, deleg, size, param)
                End If
            End If
            size += item.Length
        End Sub
#End Region

        Private Sub writeAll(ByVal proto As ISMTPTransport)
            ' Resets both address lists and moves From onto its first entry, which WriteHeaders
            ' then reads as the sender.
            recipients_.Reset()
            from_.Reset()
            from_.MoveNext()
            WriteHeaders(proto, Nothing)
            ' Standalone writing passes no delegate and a zero param, and starts the size count at
            ' 0.
            Dim size As Long = 0
            WriteBody(proto, Nothing, size, 0)
            ' Flush pushes any buffered output to the stream or file before returning.
            proto.Flush()
        End Sub

        Public Sub Serialize(ByVal stream As Stream)
            ' The stream is wrapped in NotSSLStreamer, using Encoding.Default.
            writeAll(New NotSSLStreamer(stream, Encoding.Default))
        End Sub

        Public Sub Serialize(ByVal fileName As String)
            Dim filer As New NotSSLFiler
            filer.SetFilename(fileName)
            Try
                writeAll(filer)
            Finally
                ' Finally closes the file even when writing throws.
                filer.Close()
            End Try
        End Sub
    End Class
End Namespace
