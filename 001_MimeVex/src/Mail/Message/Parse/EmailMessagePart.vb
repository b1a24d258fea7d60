' Describes one MIME part through its header values and through where its body sits in a
' MessageStream. The body is either one range of Length bytes starting at g_, or the list of
' BodyPoint chunks in b_. Values are held in Friend fields behind read-only public properties, and
' MessageStream must be set before any decode. DecodePart picks a decoder from the
' Content-Transfer-Encoding, seeks the stream and writes the result into the caller's stream; the
' string overloads then turn those bytes into text using the part's charset. Every decode and
' getSubject moves the stream's position.
Imports System.Text
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Imports System.Security.Cryptography
Imports MimeVex.Mail.Message.Parse
Namespace Mail.Message.Parse

    '**************************************************************
    ' This class represents a part of an email message.
    '
    ' All info in this part is taken from the information given
    ' at the beginning of a part.
    '
    ' A part may contain other parts (may contain many attachment
    ' for instance)
    '
    ' This class has no information about the parent and child parts
    ' of this part.
    '**************************************************************
    Public Class EmailMessagePart
        'body chunks for this part
        Friend b_ As BodyPointCollection
        Friend boundary_ As String ' multipart boundary
        Friend charset_ As String ' the charset (if any) for this part
        Friend contentDescription_ As String
        Friend contentDisposition_ As String
        Friend contentID_ As String
        Friend contentLocation_ As String
        Friend contentType_ As String ' the content type for this part (may be "text/html", for instance)
        Friend filename_ As String ' the filename for an attachment
        Friend flags_ As EmailMessagePartFlags
        Friend g_ As Long ' start of the body of a part
        Friend headers_ As String ' all the headers for this part
        Friend length_ As Long ' the length (bytes) of this part
        Friend name_ As String ' the name of an attachment
        ''' <summary>
        ''' Every decode seeks this stream and leaves it positioned after the data it read.
        ''' </summary>
        Private stream_ As MessageStream
        Friend subType_ As String ' the message subtype for this part
        Friend transEncoding_ As String ' the content transfer encoding (if any) for this part

        ''' <summary>
        ''' Text fields start as empty strings, while headers_, filename_ and b_ stay Nothing;
        ''' without chunks, a part is decoded as one range from g_.
        ''' </summary>
        Public Sub New()
            name_ = ""
            length_ = 0
            contentType_ = ""
            transEncoding_ = ""
            subType_ = ""
            contentLocation_ = ""
            contentID_ = ""
            contentDisposition_ = ""
            contentDescription_ = ""
            charset_ = ""
            boundary_ = ""
            g_ = 0
        End Sub


        ''' <summary>
        ''' Always reads the single range from g_ and never the b_ chunks. Base64 text written into
        ''' the CryptoStream is decoded by FromBase64Transform, which by default skips whitespace
        ''' such as line breaks, and the decoded bytes go to stream.
        ''' </summary>
        Friend Sub decodeBase64Data(ByVal stream As Stream)
            ' the base64 read stream
            Dim transform As New FromBase64Transform
            ' wrap the read stream and the toBase64Transform in a cryptostream
            ' this does all the interesting stuff automatically
            Dim cryptoStream As New CryptoStream(stream, transform, CryptoStreamMode.Write)
            Try
                MessageStream.Position = g_
            Catch
                Throw New InputStreamException("Could not change source position.")
            End Try
            Try
                ' A Length beyond Integer.MaxValue makes CInt throw, which surfaces as the
                ' decoding error below.
                MessageStream.write(CInt(Length), cryptoStream)
            Catch
                Throw New InputStreamException("Error decoding Base64 encoded data.")
            End Try
        End Sub


        ''' <summary>
        ''' Decodes into OutStream and discards the Decoded result.
        ''' </summary>
        Public Sub DecodePart(ByVal OutStream As System.IO.Stream)
            Dim Decoded As Boolean = False
            DecodePart(OutStream, Decoded)
        End Sub

        Public Sub DecodePart(ByRef Text As String)
            Dim Decoded As Boolean = False
            DecodePart(Text, Decoded)
        End Sub

        Public Sub DecodePart(ByVal OutStream As System.IO.Stream, ByRef Decoded As Boolean)
            ' Encodings are checked in this order, and the first Compare.contains match wins; the
            ' 8bit, 7bit and binary encodings copy bytes unchanged.
            If Compare.contains(ContentTransEncoding, "8bit") OrElse Compare.contains(ContentTransEncoding, "7bit") OrElse Compare.contains(ContentTransEncoding, "binary") Then
                ' With chunks, each BodyPoint's nSize is the seek position and its Length bytes
                ' are appended, so the output is the chunks joined in collection order.
                If (b_ IsNot Nothing) Then
                    b_.Reset()
                    For Each p As BodyPoint In b_
                        Try
                            MessageStream.Position = p.nSize
                        Catch
                            Throw New InputStreamException("Could not change source position.")
                        End Try
                        MessageStream.write(CInt(p.Length), OutStream)
                    Next
                    Decoded = True
                Else
                    Try
                        MessageStream.Position = g_
                    Catch
                        Throw New InputStreamException("Could not change source position.")
                    End Try
                    MessageStream.write(CInt(Length), OutStream)
                    Decoded = True
                End If
            ElseIf Compare.contains(ContentTransEncoding, "base64") Then
                ' decode base64 encoded data
                decodeBase64Data(OutStream)
                Decoded = True
            ElseIf Compare.contains(ContentTransEncoding, "x-uuencode") OrElse Compare.contains(ContentTransEncoding, "x-uue") Then
                ' Rewinding and skipping a begin line are handled inside decodeUUData.
                decodeUUData(OutStream)
                Decoded = True
            ElseIf Compare.contains(ContentTransEncoding, "quoted-printable") Then
                ' decode quoted-printable encoded data
                Try
                    ' Quoted-printable reads the single range from g_ and ignores any chunks.
                    MessageStream.Position = g_
                Catch
                    Throw New InputStreamException("Could not change source position.")
                End Try


                ' decode quoted-printable
                EncodingUtils.qpCopy(OutStream, MessageStream.Stream, Length)
                Decoded = True
            Else
                ' the body is not encoded with something we understand (or there _is_ no encoding)
                If (b_ Is Nothing) Then
                    Try
                        MessageStream.Position = g_
                    Catch
                        Throw New InputStreamException("Could not change source position.")
                    End Try
                    MessageStream.write(CInt(Length), OutStream)
                    ' The bytes were still copied raw; False only tells the caller that no
                    ' transfer decoding was applied.
                    Decoded = False
                Else
                    b_.Reset()
                    For Each p As BodyPoint In b_
                        Try
                            MessageStream.Position = p.nSize
                        Catch
                            Throw New InputStreamException("Could not change source position.")
                        End Try
                        MessageStream.write(CInt(p.Length), OutStream)
                    Next
                    Decoded = False
                End If
            End If
        End Sub

        Public Sub DecodePart(ByRef Text As String, ByRef Decoded As Boolean)
            ' The MemoryStream starts with a capacity of Length, so Length has to fit in an
            ' Integer.
            Dim OutStream As New System.IO.MemoryStream(CInt(Length))
            DecodePart(OutStream, Decoded)

            ' GetBuffer returns the whole backing array, which can be longer than the data, so
            ' only OutStream.Length bytes are decoded below.
            Dim AsciiA As Byte() = OutStream.GetBuffer()
            Dim DecodedCharsetEncoding As System.Text.Encoding = System.Text.Encoding.Default
            ' A charset name the runtime does not know makes GetEncoding throw and falls back to
            ' the system default; "utf-8" gives UTF-8, and an empty charset uses the default.
            If ((Charset IsNot Nothing) AndAlso (Charset.Length > 0)) Then
                Try
                    DecodedCharsetEncoding = System.Text.Encoding.GetEncoding(Charset)
                Catch
                    DecodedCharsetEncoding = System.Text.Encoding.Default
                End Try
            End If
            Text = DecodedCharsetEncoding.GetString(AsciiA, 0, CType(OutStream.Length, Integer))
            OutStream.Close()
        End Sub


        Friend Sub decodeUUData(ByVal stream As Stream)
            Try
                MessageStream.Position = g_
            Catch
                Throw New InputStreamException(("Could not change source position."))
            End Try
            ' The first line decides where decoding starts: a "begin" line is skipped and its
            ' length is taken off len; otherwise the stream goes back to g_ so the first line is
            ' decoded too.
            Dim line As String = MessageStream.GetLine()
            Dim len As Long = Length
            If line.StartsWith("begin") Then
                len = (Length - line.Length)
                MessageStream.Position = MessageStream.Position
            Else
                MessageStream.Position = g_
            End If
            UUDecoder.a(MessageStream.Stream, stream, len)
        End Sub


        ''' <summary>
        ''' Scans lines from g_ up to the first empty line or the end of the stream. It returns the
        ''' first line starting with "subject:" in any letter case, with the 8-character prefix
        ''' removed, trimmed, and passed through EncodingUtils.unMime. A missing subject or any seek
        ''' or read error gives "".
        ''' </summary>
        Friend Function getSubject() As String
            Dim str As String
            Try
                MessageStream.Position = g_
            Catch
                Return ""
            End Try
            Do
                Try
                    Dim text As String = MessageStream.GetLine()
                    If ((text Is Nothing) OrElse (text = "")) Then
                        Return ""
                    End If
                    If text.ToLower().StartsWith("subject:") Then
                        str = EncodingUtils.unMime(text.Substring(8).Trim())
                        Exit Do
                    End If
                Catch
                    Return ""
                End Try
            Loop
            Return str
        End Function


        Public ReadOnly Property Boundary() As String
            Get
                Return boundary_
            End Get
        End Property

        Public ReadOnly Property Charset() As String
            Get
                Return charset_
            End Get
        End Property

        Public ReadOnly Property ContentDescription() As String
            Get
                Return contentDescription_
            End Get
        End Property

        Public ReadOnly Property ContentDisposition() As String
            Get
                Return contentDisposition_
            End Get
        End Property

        Public ReadOnly Property ContentID() As String
            Get
                Return contentID_
            End Get
        End Property

        Public ReadOnly Property ContentLocation() As String
            Get
                Return contentLocation_
            End Get
        End Property

        Public ReadOnly Property ContentSubType() As String
            Get
                Return subType_
            End Get
        End Property

        Public ReadOnly Property ContentTransEncoding() As String
            Get
                Return transEncoding_
            End Get
        End Property

        Public ReadOnly Property ContentType() As String
            Get
                Return contentType_
            End Get
        End Property

        Public ReadOnly Property Filename() As String
            Get
                Return filename_
            End Get
        End Property

        Friend ReadOnly Property Flags() As EmailMessagePartFlags
            Get
                Return flags_
            End Get
        End Property

        Public ReadOnly Property Headers() As String
            Get
                Return headers_
            End Get
        End Property

        ''' <summary>
        ''' Computed lazily: when length_ is 0 and chunks exist, their lengths are summed and
        ''' cached, so chunks of 100 and 40 give 140. A nonzero length_ is returned as is, and a
        ''' zero total is summed again on each read.
        ''' </summary>
        Public ReadOnly Property Length() As Long
            Get
                If ((length_ = 0) AndAlso (b_ IsNot Nothing)) Then
                    b_.Reset()

                    For Each p As BodyPoint In b_
                        length_ += p.Length
                    Next


                End If
                Return length_
            End Get
        End Property

        ''' <summary>
        ''' Required by every decode and by getSubject; while it is unset, their first seek fails.
        ''' </summary>
        Friend Property MessageStream() As MessageStream
            Get
                Return stream_
            End Get
            Set(ByVal value As MessageStream)
                stream_ = value
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return name_
            End Get
        End Property

    End Class


End Namespace
