Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Collections
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Mail.Message.Parse


    ''' <summary>
    ''' A simple mail message object for parsing and retreiving email
    ''' parts.
    ''' </summary>
    Public Class EmailMessage


        ''' <summary>
        ''' Parsed form of one raw message. Header values come from the top-level header block.
        ''' EmailMessageParts is a flat list of every part in the order met in the stream. Each part
        ''' holds the message stream plus a start offset and length rather than its body text.
        ''' </summary>
        Private attachments_ As AttachmentCollection
        Private bcc_ As AddressCollection
        Private bodyParts_ As BodyPartCollection
        Private cc_ As AddressCollection
        ''' <summary>
        ''' reset does not set this, so Date stays Nothing when the message has no Date header.
        ''' </summary>
        Private date_ As MailDate
        Private from_ As AddressCollection
        Private header_ As String
        Private messageID_ As String
        Private Nonmime_ As Boolean
        Private parts_ As EmailMessagePartCollection
        Private priority_ As String
        Private replyTo_ As AddressCollection
        Private stamps_ As TimestampCollection
        Private stream_ As Stream
        Private subject_ As String
        Private to_ As AddressCollection

        ''' <summary>
        '''  Construct a new empty mail message.
        ''' </summary>
        Sub New()
            stream_ = Nothing
            Nonmime_ = False
            subject_ = ""
            reset()
        End Sub

        ''' <summary>
        ''' Construct a new mail message using the supplied stream.
        ''' </summary>
        ''' <param name="InStream">Stream to use.</param>
        Sub New(ByVal InStream As Stream)
            stream_ = Nothing
            Nonmime_ = False
            subject_ = ""
            ' reset gives the address and part collections fresh empty instances before parsing,
            ' so they start empty rather than Nothing.
            reset()

            ' must be seekable
            If InStream.CanSeek = False Then
                Throw New NotSupportedException("Stream is not seekable")
            Else
                parseStream(InStream)
            End If
        End Sub

        Private Sub addTimestamp(ByVal str As String)
            stamps_.Add(Timestamp.parse(str))
        End Sub 'addTimestamp

        ''' <summary>
        ''' Returns the value of a header parameter such as boundary or charset, or "" when it is
        ''' absent or cannot be read. For "multipart/mixed; boundary="b1"" and target "boundary" the
        ''' result is b1. For "charset=us-ascii;" it is us-ascii, with the trailing semicolon
        ''' trimmed.
        ''' </summary>
        Private Function findMimeItem(ByVal source As String, ByVal target As String) As String

            Dim foundQuote As Boolean
            Dim endLoc As Integer
            Dim returnValue As String

            Try

                ' search for start of target
                Dim match As Match = Regex.Match(source, target, RegexOptions.IgnoreCase)

                If (match.Success = False) Then
                    Return ""
                End If

                ' starting position
                Dim p As Integer = match.Index + target.Length

                ' look for begining equal sign
                If (source(p) = "="c) Then
                    p = (p + 1)
                End If ' end if equal sign not found.

                ' bypass over the beginning space if present
                While (source(p) = " "c)
                    p += 1
                End While

                ' look for beginning double quote char
                If (source(p) = Chr(34)) Then
                    p += 1
                    foundQuote = True
                End If

                ' starting position for end
                endLoc = p
                ' An unquoted value runs to the next space or the end of the string, so a
                ' semicolon directly after it is kept until trimmed below.
                If (foundQuote = False) Then
                    ' not found look for next space
                    While (endLoc < source.Length AndAlso (source(endLoc) <> " "c))
                        endLoc += 1
                    End While ' end while

                Else
                    ' was a quote use it to detect the end.
                    endLoc = source.IndexOf(Chr(34), p)
                End If ' end no quote
                ' With an opening quote but no closing one, endLoc is -1 and Substring throws,
                ' which also returns "".
                returnValue = source.Substring(p, endLoc - p).Trim()

                ' Clean up hanging semi-colons if present.
                If (returnValue.EndsWith(";")) Then
                    returnValue = returnValue.TrimEnd(New Char() {";"c})
                End If ' end find semi

                Return returnValue

            Catch
                Return ""

            End Try
        End Function 'findMimeItem

        ''' <summary>
        ''' Parse a mail message from a supplied stream.
        ''' </summary>
        ''' <param name="InStream"></param>
        Public Sub Parse(ByVal InStream As Stream)

            ' Unlike the constructors, Parse does not call reset, so parts, body parts and
            ' attachments from an earlier parse stay and new ones are added after them.
            If (InStream.CanSeek = False) Then
                Throw New NotSupportedException("Stream does not support seeking.")
            End If

            parseStream(InStream)
        End Sub

        ''' <summary>
        ''' Fills message-level fields from one unfolded top-level header line. Each test is a
        ''' case-insensitive prefix match, and the Substring offset is the name length plus one, so
        ''' the colon must directly follow the name. For example, "Subject: Hi" gives Substring(8) =
        ''' " Hi", which is trimmed to "Hi". The tests are independent Ifs, not ElseIf.
        ''' </summary>
        Private Sub parseHeader(ByVal header As String, ByVal part As EmailMessagePart)

            Dim str As String
            Dim boundary As String
            Dim charset As String
            Dim name As String
            Dim subtype As String
            ' The lowercase copy is only for matching. Values are cut from the original line so
            ' their case is kept.
            str = header.ToLower()
            If (str.StartsWith("subject")) Then
                subject_ = EncodingUtils.unMime(header.Substring(8).TrimStart(New Char() {" "c}))
            End If ' end starts with subject
            If (str.StartsWith("x-priority")) Then
                priority_ = header.Substring(11).Trim()
            End If ' end starts with x-priority
            If (str.StartsWith("to")) Then
                to_ = AddressCollection.Parse(header.Substring(3).Trim())
            End If ' end starts with to
            If (str.StartsWith("cc")) Then
                cc_ = AddressCollection.Parse(header.Substring(3).Trim())
            End If ' end starts with cc
            If (str.StartsWith("bcc")) Then
                bcc_ = AddressCollection.Parse(header.Substring(4).Trim())
            End If ' end starts with bcc
            If (str.StartsWith("from")) Then
                from_ = AddressCollection.Parse(header.Substring(5).Trim())
            End If ' end starts with from
            If (str.StartsWith("date")) Then
                date_ = New MailDate(header.Substring(5).Trim())
            End If ' end starts with date
            If (str.StartsWith("message-id")) Then
                messageID_ = header.Substring(11).Trim()
            End If ' end starts with message-id
            If (str.StartsWith("received")) Then
                addTimestamp(header.Substring(9).Trim())
            End If ' end starts with received
            If (str.StartsWith("reply-to")) Then
                replyTo_ = AddressCollection.Parse(header.Substring(9).Trim())
            End If ' end starts with reply-to
            If (str.StartsWith("content-type")) Then
                boundary = ""
                charset = ""
                name = ""
                subtype = ""
                ' All four parameter fields are overwritten, with "" when a parameter is missing.
                ' The stored content type is the main type only, for example "multipart" for
                ' multipart/mixed.
                part.contentType_ = parseMimeHeader(header.Substring(13).Trim(), boundary, charset, name, subtype)
                part.boundary_ = boundary
                part.charset_ = charset
                part.name_ = name
                part.subType_ = subtype
            End If ' end starts with content-type
            If (str.StartsWith("content-transfer-encoding")) Then
                part.transEncoding_ = header.Substring(26).Trim()
            End If ' end starts with content-transfer-encoding
        End Sub 'parseHeader

        ''' <summary>
        ''' Fills part fields from one unfolded part header line. Unlike parseHeader, Content-Type
        ''' parameters replace part values only when found, so values set earlier on the same part
        ''' are kept. Always returns 0.
        ''' </summary>
        Private Function parseMimeHeader(ByVal str As String, ByVal part As EmailMessagePart) As Long

            Dim lower As String
            Dim endSlash As Integer
            Dim boundary As String
            Dim charset As String
            Dim name As String
            Dim subtype As String
            lower = str.ToLower()
            If (lower.StartsWith("content-id")) Then
                part.contentID_ = str.Substring(11).Trim()
            End If ' end starts with content-id
            If (lower.StartsWith("content-description")) Then
                part.contentDescription_ = str.Substring(20).Trim()
            End If ' end starts with content-description
            If (lower.StartsWith("content-location")) Then
                part.contentLocation_ = str.Substring(17).Trim()
            End If ' end starts with content-location
            If (lower.StartsWith("content-description")) Then
                part.contentDescription_ = str.Substring(20).Trim()
            End If ' end starts with content-description
            If (lower.StartsWith("content-type")) Then
                boundary = ""
                charset = ""
                name = ""
                subtype = ""
                part.contentType_ = parseMimeHeader(str.Substring(13).Trim(), boundary, charset, name, subtype)

                ' if not boundary is found use the parent one.
                If (charset.Length > 0) Then
                    part.charset_ = charset
                End If

                If (boundary.Length > 0) Then
                    part.boundary_ = boundary
                End If

                If (name.Length > 0) Then
                    part.name_ = EncodingUtils.unMime(name)
                End If

                If (subtype.Length > 0) Then
                    part.subType_ = subtype
                End If
            End If ' end starts with content-type
            If (lower.StartsWith("content-transfer-encoding")) Then
                part.transEncoding_ = str.Substring(26).Trim()
            End If ' end starts with content-transfer-encoding
            If (lower.StartsWith("content-disposition")) Then
                ' The disposition value is the text before the first semicolon.
                ' "Content-Disposition: attachment; filename=a.txt" gives attachment, and the
                ' filename is then looked up. Without a semicolon no filename is read.
                endSlash = str.IndexOf(";")
                If (endSlash = -1) Then
                    part.contentDisposition_ = str.Substring(20).Trim()
                Else
                    part.contentDisposition_ = str.Substring(20, endSlash - 20).Trim()
                    part.filename_ = EncodingUtils.unMime(findMimeItem(str, "filename"))
                End If ' end find end
            End If ' end starts with content-disposition
            ' A header named just Disposition is handled the same way, with offset 12 instead of
            ' 20.
            If (lower.StartsWith("disposition")) Then
                ' find the next semi-colon
                endSlash = str.IndexOf(";")

                ' if no semi-colon.
                If (endSlash = -1) Then
                    part.contentDisposition_ = str.Substring(12).Trim()
                Else

                    part.contentDisposition_ = str.Substring(12, endSlash - 12).Trim()

                    part.filename_ = EncodingUtils.unMime(findMimeItem(str, "filename"))
                End If
                ' end find actual end.
            End If ' end starts with disposition
            Return 0
        End Function 'parseMimeHeader

        ''' <summary>
        ''' Splits a Content-Type value into main type, subtype and parameters. "text/plain;
        ''' charset=utf-8" returns "text" with subtype "plain" and charset "utf-8". Parameters are
        ''' looked up only when a semicolon is present.
        ''' </summary>
        Private Function parseMimeHeader(ByVal header As String, ByRef boundary As String, ByRef charset As String, ByRef name As String, ByRef subtype As String) As String

            Dim str As String
            Dim response As String
            boundary = ""
            charset = ""
            name = ""
            subtype = ""

            response = ""
            ' find beginning of semi-colon
            Dim endSlash As Integer = header.IndexOf(";")

            ' if the header contains a semicolon then split on that
            ' character and examine both halves.
            If (endSlash <> -1) Then

                ' parse the first half of the line.
                response = header.Substring(0, endSlash).Trim()

                Dim temp As String() ' temp buffer

                Try

                    temp = response.Split(New Char() {"/"c})

                    If (temp.Length > 0) Then
                        response = temp(0)
                        ' we want the subtype for non-message parts header.
                    End If

                    If (temp.Length > 1) Then
                        subtype = temp(1)
                    End If

                Catch
                    ' This will allow partital data to be returned.
                End Try

                ' Now look for the boundary, charset and the name.
                ' The name comes into play for content-class. It is the default name to
                ' use for the part.
                boundary = findMimeItem(header, "boundary")
                charset = findMimeItem(header, "charset")
                name = findMimeItem(header, "name")

            Else
                ' must be a single value only
                Try
                    ' Without a semicolon, "text/html" returns "text" with subtype "html". With no
                    ' slash, st(1) throws before anything is assigned, and the whole header is
                    ' returned with an empty subtype.
                    Dim Buf As Char() = New Char() {"/"c}
                    Dim st As String() = header.Trim().Split(Buf)

                    subtype = st(1)
                    response = st(0)
                    str = response

                Catch
                    str = header
                End Try
                Return str

            End If ' end header has semi-colon

            Return response

        End Function 'parseMimeHeader

        ' very import function used for recursive message parsing.
        Private Function parsePart(ByVal inStream As MessageStream, ByVal p1 As EmailMessagePart, ByVal p2 As String, ByVal flags As EmailMessagePartFlags) As Integer

            Dim part As EmailMessagePart = p1
            Dim str As String
            Dim in_ As String
            Dim bodybuf As StringBuilder

            While (True)

                ' Each sibling gets a new header buffer, so part.headers_ receives only that
                ' part's header lines.
                bodybuf = New StringBuilder(500)

                ' read in the header line by line.
                str = inStream.GetLine()

                ' The header block ends at the first empty line or at end of stream.
                While ((Not str Is Nothing) AndAlso (str.Length > 0))

                    in_ = inStream.GetLine()

                    ' this while reads in the rest of the multiline items.
                    While ((Not in_ Is Nothing) AndAlso ((in_.StartsWith(Chr(9)) = True) OrElse (in_.StartsWith(" "))))
                        str = (str + ("" + (Chr(13) + (Chr(10) + in_))))
                        in_ = inStream.GetLine()
                    End While ' end loop looking for lines that start with space or a tab

                    bodybuf.Append(str)
                    ' CRLF goes between header lines only, not after the last one.
                    If ((in_ Is Nothing) = False AndAlso (in_.Length > 0)) Then
                        bodybuf.Append("" + (Chr(13) + Chr(10)))
                    End If ' end buffer is not empty
                    parseMimeHeader(str, part)
                    str = in_

                End While ' end while have a header line

                part.headers_ = bodybuf.ToString

                ' detect end of stream.
                If (inStream.peek() = -1) Then
                    Exit While

                End If ' end stream is positioned at end of file

                ' now check for mime correct item.
                ' If not related then it is an attachment.
                If (Not flags = EmailMessagePartFlags.RelatedToBody) Then
                    part.flags_ = EmailMessagePartFlags.Attachment
                Else
                    part.flags_ = EmailMessagePartFlags.RelatedToBody
                End If

                ' No Content-Type means plain text, or an embedded message when the parent is a
                ' digest.
                If (part.ContentType = "") Then
                    If (Not flags = EmailMessagePartFlags.RFC822) Then
                        part.flags_ = EmailMessagePartFlags.Text

                    Else
                        part.flags_ = EmailMessagePartFlags.RFC822
                    End If ' end not a rfc 822 item
                End If ' end no content type

                ' detect text based types
                If (Not part.ContentSubType = "" AndAlso Not part.ContentType = "") Then

                    If (Compare.contains(part.ContentType, "text")) Then
                        ' should be set by now.
                        ' if we dont know thet subtype then skip
                        ' over the message.
                        If (Compare.contains(part.ContentSubType, "plain")) Then
                            part.flags_ = EmailMessagePartFlags.Text
                        ElseIf (Compare.contains(part.ContentSubType, "html")) Then
                            part.flags_ = EmailMessagePartFlags.HTML
                        ElseIf (Compare.contains(part.ContentSubType, "enriched")) Then
                            part.flags_ = EmailMessagePartFlags.Enriched
                        ElseIf (Compare.contains(part.ContentSubType, "rtf")) Then
                            part.flags_ = EmailMessagePartFlags.RTF
                        ElseIf (Compare.contains(part.ContentSubType, "rich")) Then
                            part.flags_ = EmailMessagePartFlags.Enriched
                        ElseIf (Compare.contains(part.ContentSubType, "xml")) Then
                            part.flags_ = EmailMessagePartFlags.XML
                        End If ' end subtype detection

                    End If ' end if is text type i.e. text/plain
                Else
                    ' A text type with no subtype is handled as an attachment.
                    If (Compare.contains(part.ContentType, "text")) Then
                        part.flags_ = EmailMessagePartFlags.Attachment
                    End If
                End If ' end SubType not empty

                If (Not part.Filename Is Nothing AndAlso part.Filename.Length > 0) Then
                    part.flags_ = EmailMessagePartFlags.Attachment
                End If ' end detect attachment by name.

                ' if part is a rfc822 message then set the flag.
                If (Compare.contains(part.ContentType, "message")) Then
                    If (Compare.contains(part.ContentSubType, "rfc822")) Then
                        part.flags_ = EmailMessagePartFlags.RFC822
                    End If ' end subtype is rfc822
                End If ' end type is message.

                ' if part has an inline content disposition.
                If (Compare.contains(part.ContentDisposition, "inline")) Then
                    If (Not (part.Filename Is Nothing)) Then
                        part.flags_ = EmailMessagePartFlags.Attachment
                    End If
                End If ' end if we inline disposition with a file name supplied.

                ' if part has an attach content disposition.
                If (Compare.contains(part.ContentDisposition, "attach")) Then
                    If (Not (part.Filename Is Nothing)) Then
                        part.flags_ = EmailMessagePartFlags.Attachment
                    End If
                End If ' end if we attach disposition with a file name supplied.

                ' part has an attachment disposition.
                Dim IsAttachment As Boolean = False
                ' "attachment" also contains "attach", so the flag is already set. IsAttachment is
                ' what keeps the part from being relabelled Multipart below.
                If (Compare.contains(part.ContentDisposition, "attachment")) Then
                    part.flags_ = EmailMessagePartFlags.Attachment
                    IsAttachment = True
                End If 'end disp is attachment

                ' detect end of stream.
                If (inStream.peek() = -1) Then
                    Exit While
                End If ' end stream is positioned at end of file

                ' continue parsing.
                part.g_ = inStream.Position

                ' if multipart then look for boundary and parse.
                If (part.Boundary.Length = 0) Then
                    ' no boundary so we are now going to look for the next boundary
                    ' coming up then.
                Else
                    ' read in loop the parts look for boundary on header.
                    Try

                        Dim subPart As EmailMessagePart
                        Dim subFlags As EmailMessagePartFlags
                        Dim message As String = ""

                        Try
                            ' loop till finding the boundry statement
                            While (True)
                                ' Length is taken before each read, so the boundary line is left
                                ' out and the part's length covers only the text before it.
                                part.length_ = (inStream.Position - part.g_)


                                message = inStream.GetLine()

                                ' page done or found the boundary item.
                                If ((message Is Nothing) OrElse (message.IndexOf(part.Boundary) <> -1)) Then
                                    Exit While
                                End If
                            End While

                        Catch excHandle As NullReferenceException
                            Return 0
                        End Try

                        ' make sure a attachment with a boundary is not
                        ' mis-labeled as an multipart attachment.				
                        If (Not IsAttachment) Then
                            part.flags_ = EmailMessagePartFlags.Multipart
                        End If
                        subFlags = EmailMessagePartFlags.None
                        ' handle cases when it is related content.
                        If (Compare.contains(part.ContentSubType, "related")) Then
                            subFlags = EmailMessagePartFlags.RelatedToBody

                        End If 'end contains "related"

                        ' handle case when it is rfc822 subitem
                        If (Compare.contains(part.ContentSubType, "digest")) Then
                            subFlags = EmailMessagePartFlags.RFC822

                        End If 'end contains "digest"

                        subPart = New EmailMessagePart()
                        subPart.MessageStream = inStream
                        ' The child is added before the recursive call, so it precedes its own
                        ' children in the list.
                        EmailMessageParts.Add(subPart)
                        ' The child's siblings are parsed inside this call. It returns after the
                        ' closing delimiter of this part's boundary, and the scan below continues
                        ' from there.
                        parsePart(inStream, subPart, part.Boundary, subFlags)
                    Catch excHandle As NullReferenceException
                        Return 0
                    End Try
                End If

                ' there is no next bound then return.
                If ((p2 Is Nothing) OrElse (p2.Length = 0)) Then
                    ' move to the end of the part.
                    part.length_ = (inStream.Length - inStream.Position)
                    Return 0

                End If ' end boundary is no length or nothing

                ' we will continue parsing the part now 
                ' when it is found.
                Dim message2 As String = ""
                Try
                    message2 = inStream.GetLine()
                    While (Not message2 Is Nothing)

                        ' if found quit
                        If (message2.IndexOf(p2) <> -1) Then
                            Exit While
                        End If

                        ' advance the length
                        part.length_ = (inStream.Position - part.g_)

                        ' continue reading till we find the boundary
                        ' if it is never found then fall to an EOF
                        message2 = inStream.GetLine()

                    End While
                Catch excHandle As NullReferenceException
                    Return 0
                End Try

                ' if nothing then exit
                ' or if we found the end of message item.
                If ((message2 Is Nothing) OrElse (message2.EndsWith("--") = True)) Then
                    Return 0
                End If

                ' now re-run the loop for the next sub part.
                Dim sub1 As EmailMessagePart = New EmailMessagePart()
                sub1.MessageStream = inStream
                EmailMessageParts.Add(sub1)
                part = sub1

            End While ' end part is not null

            Return 0

        End Function 'parsePart

        ''' <summary>
        ''' Reads the message in two passes. Top-level headers fill the message fields. A message
        ''' with a Content-Type is then rewound and parsed again as MIME parts, starting from the
        ''' same root part; one without is scanned for uuencoded blocks. Finally each part is sorted
        ''' into BodyParts or Attachments.
        ''' </summary>
        Private Sub parseStream(ByVal stream As Stream)

            Dim line As String
            Dim line2 As String
            Dim message As MessageStream
            Dim part As EmailMessagePart
            ' parent part
            Try

                ' use a fast custom reader.
                message = New MessageStream(stream)

                ' read in the top line.
                line = message.GetLine()

                ' This is thrown inside the Try, so the caller receives it wrapped by one of the
                ' handlers at the end.
                If (line Is Nothing) Then
                    Throw New InputStreamException("Error reading from stream.")
                End If ' end could not read from stream.

                ' setup root part.
                part = New EmailMessagePart()
                ' The root part is always the first entry in EmailMessageParts.
                EmailMessageParts.Add(part)
                part.MessageStream = message

                ' reading in the mandatory header block
                Dim bodybuf As New StringBuilder(500)

                While ((Not line Is Nothing) AndAlso (line.Length > 0))

                    line2 = message.GetLine()

                    While (Not (line2 Is Nothing))

                        ' check to see if line is a seperator 
                        ' between the header and the body or part.
                        If (Not line2.StartsWith(Chr(9)) AndAlso Not line2.StartsWith(" ")) Then
                            Exit While
                        End If ' end it is not formated like a header seperator

                        line = line & vbCrLf & line2
                        line2 = message.GetLine()

                    End While ' end look next line header value for multiline
                    bodybuf.Append(line)
                    If Not line2 Is Nothing AndAlso line2.Length > 0 Then
                        bodybuf.Append(vbCrLf)
                    End If
                    parseHeader(line, part)
                    line = line2

                End While ' end are still in header section

                ' The raw header block, with folded lines kept together with their CRLFs.
                header_ = bodybuf.ToString

                stream_ = stream

                ' detect end of stream.
                If (message.peek = -1) Then
                    Exit Sub
                End If ' end stream is positioned at end of file

                If (Not part.ContentType = "") Then

                    ' position to start of message part and
                    ' begin parsing the parts.
                    message.Position = 0
                    ' The root's own boundary is also passed as the enclosing one. After the child
                    ' parts return, the text after the closing delimiter is therefore scanned for
                    ' another boundary up to the end of the stream.
                    parsePart(message, part, part.Boundary, EmailMessagePartFlags.None)

                    If (part.Boundary.Length > 0) Then
                        part.length_ = (message.Position - part.g_)
                    End If ' end part has a boundary.
                Else


                    ' no content type is given so
                    ' assume text/plain
                    ' check for uu-encoded blocks.
                    Dim bp As BodyPoint = New BodyPoint()
                    bp.nSize = message.Position
                    part.b_ = New BodyPointCollection()
                    part.b_.Add(bp)
                    part.flags_ = EmailMessagePartFlags.Text
                    NonMime = True


                    ' Look for blocks
                    line = message.GetLine()

                    While (Not line Is Nothing)

                        ' The range grows line by line up to the current position.
                        bp.Length = (message.Position - bp.nSize)

                        ' found a begin 666 line so lets find the body section
                        If (line.StartsWith("begin 6")) Then
                            ' Drops the begin line and its two-byte CRLF from the range. With a
                            ' range starting at 100 and position 200 after reading "begin 644
                            ' a.txt" (15 characters), the length is 200 - 100 - 15 - 2 = 83.
                            bp.Length = (message.Position - bp.nSize - line.Length - 2)

                            ' A range shorter than 3 bytes is dropped.
                            If (bp.Length < 3) Then
                                part.b_.Remove(bp)
                            End If

                            ' begin parsing the uu-encoded section
                            Dim subPart As EmailMessagePart = New EmailMessagePart()
                            subPart.MessageStream = message
                            EmailMessageParts.Add(subPart)
                            ' The third space-separated field is the file name. A begin line with
                            ' fewer than three fields throws, and that ends as a ParsingException.
                            Dim parts As String() = line.Split(New Char() {" "c})

                            subPart.name_ = parts(2)

                            subPart.flags_ = EmailMessagePartFlags.Attachment
                            subPart.transEncoding_ = "x-uuencode"

                            ' set end part
                            subPart.g_ = message.Position
                            line = message.GetLine()

                            ' hunt for the end 
                            While (Not line Is Nothing) AndAlso line.IndexOf("end") = -1
                                subPart.length_ = (message.Position - subPart.g_)

                                line = message.GetLine()

                            End While

                            ' if nothing stop else keep scanning for more uu-parts
                            bp = New BodyPoint()
                            bp.nSize = message.Position

                            part.b_.Add(bp)

                        End If ' is uu-encoded start temp sub part.

                        line = message.GetLine()
                    End While

                    ' A trailing range under 2 bytes is dropped; otherwise it runs to the end of
                    ' the stream.
                    If ((message.Position - bp.nSize) < 2) Then
                        part.b_.Remove(bp)

                    Else
                        bp.Length = (message.Position - bp.nSize)
                    End If

                End If ' end does not have a content type
                EmailMessageParts.Reset()

                ' now parse the collection of parts into attachments or body parts.
                Dim partEnum As System.Collections.IEnumerator = EmailMessageParts.GetEnumerator
                ' Disposes the enumerator if it supports it, as For Each would.
                Dim disposable As System.IDisposable = TryCast(partEnum, IDisposable)

                Try
                    Dim emailpart As EmailMessagePart

                    While partEnum.MoveNext

                        emailpart = CType(partEnum.Current, EmailMessagePart)

                        ' Text, Enriched, HTML and RTF take precedence over Attachment. Parts
                        ' flagged only Multipart, RFC822, XML, RelatedToBody or None go into
                        ' neither collection.
                        If ((emailpart.flags_ And EmailMessagePartFlags.Text) > 0) OrElse _
                            ((emailpart.flags_ And EmailMessagePartFlags.Enriched) > 0) OrElse _
                            ((emailpart.flags_ And EmailMessagePartFlags.HTML) > 0) OrElse _
                            ((emailpart.flags_ And EmailMessagePartFlags.RTF) > 0) Then
                            BodyParts.Add(New BodyPart(emailpart))

                        ElseIf ((emailpart.flags_ And EmailMessagePartFlags.Attachment) > 0) OrElse _
                            ((emailpart.flags_ And EmailMessagePartFlags.NonMimeAttachment) > 0) Then
                            Attachments.Add(New Attachment(emailpart))

                        End If

                    End While 'check each part to see what it is.
                Finally
                    If Not disposable Is Nothing Then disposable.Dispose()
                End Try

                ' call end of read to get the file pointers correct in the positions.
                EmailMessageParts.Reset()

                BodyParts.Reset()
                Attachments.Reset()

            Catch excHandle1 As IOException
                Throw New InputStreamException("File IO exception occured during parsing.", excHandle1)

            Catch excHandle2 As ArgumentOutOfRangeException

                Throw New ParsingException("Error parsing message.", excHandle2)

            Catch excHadle3 As Exception

                Throw New ParsingException("Error parsing message.", excHadle3)
            End Try
        End Sub 'parseStream

        Private Sub reset()

            from_ = New AddressCollection()
            to_ = New AddressCollection()
            cc_ = New AddressCollection()
            bcc_ = New AddressCollection()
            replyTo_ = New AddressCollection()
            parts_ = New EmailMessagePartCollection()
            attachments_ = New AttachmentCollection()
            bodyParts_ = New BodyPartCollection()

            stamps_ = New TimestampCollection()
            Nonmime_ = False
            subject_ = ""
            messageID_ = ""
            priority_ = ""
            header_ = ""
            stream_ = Nothing

        End Sub 'reset 

        ''' <summary>
        ''' Convert the current incoming message into a message that can be
        ''' used by the emailmessage.build class to send.
        ''' </summary>
        ''' <returns>A MimeVex.Mail.Message.Build.EmailMessage object</returns>
        ''' <remarks></remarks>
        Public Function toBuildMessage() As MimeVex.Mail.Message.Build.EmailMessage

            Dim message As New MimeVex.Mail.Message.Build.EmailMessage
            Dim i As Integer

            'Copy over data
            message.Subject = Me.Subject

            If ReplyTo.Count > 0 Then
                message.ReplyTo = ReplyTo(0).Email
            End If

            For i = 0 To Me.To.Count - 1
                message.Recipients.Add(Me.To(i).Email, Me.To(i).Name, RecipientType.To)
            Next

            For i = 0 To Me.BCC.Count - 1
                message.Recipients.Add(Me.BCC(i).Email, Me.BCC(i).Name, RecipientType.BCC)
            Next

            For i = 0 To Me.CC.Count - 1
                message.Recipients.Add(Me.CC(i).Email, Me.CC(i).Name, RecipientType.CC)
            Next

            message.Priority = Me.Priority

            If Me.From.Count > 0 Then
                message.From = New Address(Me.From(0).Email, Me.From(0).Name)
            End If

            'Add attachments and bodyparts
            Dim memstream As MemoryStream
            For i = 0 To Me.Attachments.Count - 1
                memstream = New MemoryStream
                Dim Base64 As Boolean = False
                ' Each attachment is saved into its own MemoryStream, from which the outgoing
                ' attachment is built.
                Me.Attachments(i).Save(memstream, Base64)
                Dim attach As New MimeVex.Mail.Message.Build.Attachment(memstream, Me.Attachments(i).Filename)
                message.Attachments.Add(attach)
            Next

            For i = 0 To Me.BodyParts.Count - 1
                Dim format As MimeVex.Mail.Message.Build.BodyPartFormat = MimeVex.Mail.Message.Build.BodyPartFormat.Plain
                Select Case Me.BodyParts(i).Format
                    Case BodyPartFormat.Text
                        format = MimeVex.Mail.Message.Build.BodyPartFormat.Plain
                    Case BodyPartFormat.HTML
                        format = MimeVex.Mail.Message.Build.BodyPartFormat.HTML
                    Case BodyPartFormat.RTF
                        ' RTF maps to Enriched, and any format not listed here stays Plain.
                        format = MimeVex.Mail.Message.Build.BodyPartFormat.Enriched
                    Case BodyPartFormat.XML
                        format = MimeVex.Mail.Message.Build.BodyPartFormat.XML
                    Case BodyPartFormat.Enriched
                        format = MimeVex.Mail.Message.Build.BodyPartFormat.Enriched
                End Select
                message.BodyParts.Add(Me.BodyParts(i).BodyText, format)
            Next

            Return message
        End Function

        ''' <summary>
        ''' Gets the attachments for the current mail message.
        ''' </summary>
        Public ReadOnly Property Attachments() As AttachmentCollection
            Get
                Return attachments_
            End Get
        End Property

        ''' <summary>
        '''  Gets the base stream used by the current mail message.
        ''' </summary>
        Public ReadOnly Property BaseStream() As Stream
            Get
                Return stream_
            End Get
        End Property

        ''' <summary>
        '''  Gets the list of BCC recipients for the current mail message.
        ''' </summary>
        Public ReadOnly Property BCC() As AddressCollection
            Get
                Return bcc_
            End Get
        End Property

        ''' <summary>
        '''  Gets the body parts for the current mail message.
        ''' </summary>
        Public ReadOnly Property BodyParts() As BodyPartCollection
            Get
                Return bodyParts_
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of Carbon copy receipients for the current
        ''' mail message.
        ''' </summary>
        Public ReadOnly Property CC() As AddressCollection
            Get
                Return cc_
            End Get
        End Property

        ''' <summary>
        '''  Gets the date time of the current mail message object.
        ''' </summary>
        Public ReadOnly Property [Date]() As MailDate
            Get
                Return date_
            End Get
        End Property
        ''' <summary>
        ''' Flat list of every part in stream order. It includes the root and any multipart
        ''' containers, which go into neither BodyParts nor Attachments.
        ''' </summary>
        Public Property EmailMessageParts() As EmailMessagePartCollection
            Get
                Return parts_
            End Get
            Set(ByVal Value As EmailMessagePartCollection)
                parts_ = Value
            End Set
        End Property
        ''' <summary>
        '''  Gets the list of senders of the current mail
        '''  message object.
        ''' </summary>
        Public ReadOnly Property From() As AddressCollection
            Get
                Return from_
            End Get
        End Property

        ''' <summary>
        '''  Gets the header of the current message object.
        ''' </summary>
        Public ReadOnly Property Header() As String
            Get
                Return header_
            End Get
        End Property

        ''' <summary>
        ''' Gets the ID value of the current message object.
        ''' </summary>
        Public ReadOnly Property MessageID() As String
            Get
                Return messageID_
            End Get
        End Property

        Private WriteOnly Property NonMime() As Boolean
            Set(ByVal Value As Boolean)
                Nonmime_ = Value
            End Set
        End Property

        ''' <summary>
        '''  Gets the priority level of the current
        '''  mail message object.
        ''' </summary>
        Public ReadOnly Property Priority() As String
            Get
                Return priority_
            End Get
        End Property

        ''' <summary>
        '''  Gets a indexable list of reply to addresses in the 
        '''  current mail message object.
        ''' </summary>
        Public ReadOnly Property ReplyTo() As AddressCollection
            Get
                Return replyTo_
            End Get
        End Property

        ''' <summary>
        '''  Gets the subject of the current mail
        '''  message object.
        ''' </summary>
        Public ReadOnly Property Subject() As String
            Get
                Return subject_
            End Get
        End Property

        ''' <summary>
        ''' Gets a list of timestamps contained in the mail
        ''' message.
        ''' </summary>
        Public ReadOnly Property Timestamps() As TimestampCollection
            Get
                Return stamps_
            End Get
        End Property
        Public ReadOnly Property [To]() As AddressCollection
            Get
                Return to_
            End Get
        End Property

    End Class 'EmailMessage

End Namespace 'MimeVex.Mail.Message.Parse
