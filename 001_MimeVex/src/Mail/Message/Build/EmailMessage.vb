' Holds the parts of an outgoing email in replaceable collections and converts them into a
' MimeMessage for output. The parts are the sender, recipients, subject, custom headers, text body
' parts, inline images and attachments. ImportBody fills the body collections from a file by way
' of a temporary MimeMessage. to_l walks every collection, turns each entry into a MimePartBody or
' MimePartItem, and copies the scalar settings across. SaveMessage calls to_l and serializes the
' result to a stream or file. Reset and the second constructor rebuild all collections, so
' anything added earlier is dropped from the message.
Imports System.IO
Imports System.Text
Imports MimeVex.Mail.Smtp
Imports MimeVex.Mail.Message.Build

Namespace Mail.Message.Build
''' <summary>
''' Represents an Email message
''' </summary>
''' <remarks></remarks>
Public Class EmailMessage
    Dim attachments_ As AttachmentCollection
    Dim bodyPartItems_ As BodyPartItemCollection
    Dim bodyParts_ As BodyPartCollection
    Dim charsetEncoding_ As System.Text.Encoding
    ''' <summary>
    ''' Copied as-is into MimeMessage.Options by to_l; Reset leaves it unchanged.
    ''' </summary>
    Dim flags_ As OptionFlags
    Dim from_ As Address
    Dim headers_ As CustomHeaderCollection
    Dim priority_ As String
    Dim recipients_ As RecipientCollection
    Dim replyTo_ As String
    Dim returnReceiptTo_ As String
    Dim subject_ As String
    ''' <summary>
    ''' The zip settings are copied to the MimeMessage by to_l and are not touched by Reset, so they
    ''' survive reuse of the object.
    ''' </summary>
    Dim zipAttachments_ As Boolean = False
    Dim zipFilename_ As String = "zippedAttachment.zip"

    ''' <summary>
    ''' Starts with empty collections, no flags and the system default encoding; subject, priority
    ''' and the reply addresses stay Nothing.
    ''' </summary>
    Public Sub New()
        recipients_ = New RecipientCollection
        from_ = New Address
        headers_ = New CustomHeaderCollection
        flags_ = OptionFlags.None
        bodyParts_ = New BodyPartCollection
        bodyPartItems_ = New BodyPartItemCollection
        attachments_ = New AttachmentCollection
        charsetEncoding_ = System.Text.Encoding.Default

    End Sub

    ''' <summary>
    ''' Reset must run before the Add calls below because it creates the collections they write
    ''' into. The body goes in through the two-argument Add, so it is quoted-printable.
    ''' </summary>
    Public Sub New(ByVal RecipientEmail As String, ByVal FromEmail As String, ByVal Subject As String, ByVal BodyText As String, ByVal BodyFormat As BodyPartFormat)
        flags_ = OptionFlags.None
        replyTo_ = Nothing
        returnReceiptTo_ = Nothing
        Reset()
        recipients_.Add(RecipientEmail)
        from_.Email = FromEmail
        subject_ = Subject
        bodyParts_.Add(BodyText, BodyFormat)
    End Sub

    ''' <summary>
    ''' Imports the body of an email message from file
    ''' </summary>
    ''' <param name="Filename">Filename of the file to import</param>
    ''' <param name="Format">Format of the body to be imported</param>
    ''' <remarks></remarks>
    Public Sub ImportBody(ByVal Filename As String, ByVal Format As BodyPartFormat, ByVal ImportFlags As ImportBodyFlags)

        ' Temporary MimeMessage used only as a parsing target; its parts are copied into this
        ' message's collections at the end.
        Dim Message As New MimeMessage

        If Format = BodyPartFormat.HTML Then
            Try
                Message.importHTML(Filename, ImportFlags, Me.CharsetEncoding)
            Catch e As Exception
                ' Wraps using the caught exception's own message and its inner exception, not the
                ' caught exception itself.
                Throw New FileIOException(e.Message, e.InnerException)
            End Try

        Else
            'Try to import a text body
            Dim MyStream As FileStream = Nothing
            Dim StreamReader As StreamReader = Nothing
            Try
                ' Opened read-only with FileShare.Read so other readers may keep the file open;
                ' the text is decoded with CharsetEncoding.
                MyStream = New FileStream(Filename, FileMode.Open, FileAccess.Read, FileShare.Read)
                StreamReader = New StreamReader(MyStream, Me.CharsetEncoding)
            Catch e As Exception
                ' Only the FileStream can be open at this point because the reader is created
                ' last; closing it before rethrowing keeps the file handle from staying open.
                If MyStream IsNot Nothing Then MyStream.Close()
                Throw New FileIOException("Error opening file.", e)
            End Try

            Dim MyMIMEPart As New MimePartBody
            Try
                MyMIMEPart.Data = StreamReader.ReadToEnd
            Finally
                ' Closing the reader also closes MyStream, and the Finally does so even when
                ' ReadToEnd fails.
                StreamReader.Close()
            End Try
            ' Enriched maps to text/rtf here as it does in to_l; any other format that reaches
            ' this branch gets text/enriched.
            If (Format = BodyPartFormat.Plain) Then
                MyMIMEPart.ContentType = "text/plain"
            ElseIf Format = BodyPartFormat.Enriched Then
                MyMIMEPart.ContentType = "text/rtf"
            ElseIf Format = BodyPartFormat.XML Then
                MyMIMEPart.ContentType = "text/xml"
            Else
                MyMIMEPart.ContentType = "text/enriched"
            End If
            Message.BodyParts.Add(MyMIMEPart)

        End If

        'Appropriate the required values from MimeMessage to EmailMessage
        'Import BodyParts
        Message.BodyParts.Reset()
        ' Only an exact text/html content type comes back as HTML. Every other type, including the
        ' rtf and xml types set above, is added as Plain, and all imported parts are
        ' quoted-printable. The parts are appended after any existing body parts.
        For Each oBodyPart As MimePartBody In Message.BodyParts
            If (oBodyPart.ContentType = "text/html") Then
                BodyParts.Add(oBodyPart.Data, BodyPartFormat.HTML, BodyPartEncoding.QuotedPrintable)
            Else
                BodyParts.Add(oBodyPart.Data, BodyPartFormat.Plain, BodyPartEncoding.QuotedPrintable)
            End If
        Next

        'Import Body Images
        For Each oAttachment As MimePartItem In Message.Attachments
            ' Only attachments carrying FlagCID become BodyPartItems; the other attachments
            ' produced by the import are dropped.
            If (oAttachment.Options And MimePartOptions.FlagCID) > 0 Then
                BodyPartItems.Add(oAttachment.Data, oAttachment.ContentID)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Resets a EmailMessage object for a new use
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Replaces every collection with a new one rather than clearing it, so collections
        ' obtained earlier through the properties keep their contents but no longer belong to this
        ' message; flags and zip settings are kept.
        attachments_ = New AttachmentCollection
        recipients_ = New RecipientCollection
        headers_ = New CustomHeaderCollection
        bodyParts_ = New BodyPartCollection
        from_ = New Address
        charsetEncoding_ = System.Text.Encoding.Default
        bodyPartItems_ = New BodyPartItemCollection
        returnReceiptTo_ = Nothing
        replyTo_ = Nothing
        subject_ = Nothing
        priority_ = Nothing
    End Sub


    ''' <summary>
    ''' Saves the message to the given stream
    ''' </summary>
    ''' <param name="stream">The stream where to save</param>
    ''' <remarks></remarks>
    Public Sub SaveMessage(ByVal stream As System.IO.Stream)
        ' Passes 1 so the saved output carries the x-sender and x-receiver headers.
        Me.to_l(1).Serialize(stream)
    End Sub

    ''' <summary>
    ''' Saves the message to the given file
    ''' </summary>
    ''' <param name="name">The file where to save to message</param>
    ''' <remarks></remarks>
    Public Sub SaveMessage(ByVal name As String)
        Me.to_l(1).Serialize(name)
    End Sub

    ''' <summary>
    ''' Builds a new MimeMessage on every call. When param is 1, an x-sender header and one
    ''' x-receiver header per recipient are written ahead of the custom headers. Each header is a
    ''' "Name: Value" line ending in vbNewLine, and all of them are joined into one CustomHeaders
    ''' string.
    ''' </summary>
    Friend Function to_l(ByVal param As Integer) As MimeMessage
        Dim l As New MimeMessage
        l.ZipAttachments = Me.ZipAttachments
        l.ZipFilename = Me.ZipFilename
        l.From.Add(Me.From.Email, Me.From.Name)
        l.CharsetEncoding = Me.CharsetEncoding
        l.Options = Me.Flags
        Dim headers As New StringBuilder
        If param = 1 Then headers.Append("x-sender: <" & Me.From.Email & ">" & vbNewLine)
        For Each r As Recipient In Recipients
            ' CType converts the recipient type by its numeric value, so the type written matches
            ' only while the two enums' values line up.
            l.Recipients.Add(r.Email, r.Name, CType(r.Type, AddresseeType))
            If param = 1 Then headers.Append("x-receiver: <" & r.Email & ">" & vbNewLine)
        Next
        For Each header As CustomHeader In CustomHeaders
            headers.Append(header.Name & ": " & header.Value & vbNewLine)
        Next
        l.CustomHeaders = headers.ToString()


        'Attachments
        Attachments.Reset()
        For Each oAttachment As Attachment In Attachments
            ' Each attachment carries its file name and, if set, a stream; the FlagFile or
            ' FlagStream choice below decides which of the two is used.
            Dim oMimePartItem As New MimePartItem
            oMimePartItem.Data = oAttachment.Filename
            oMimePartItem.Encoding = oAttachment.Encoding
            oMimePartItem.Stream = oAttachment.Stream
            ' An empty or missing display name is left unset on the MIME item.
            If (Not (oAttachment.DisplayName Is Nothing)) AndAlso (oAttachment.DisplayName.Length > 0) Then
                oMimePartItem.DisplayName = oAttachment.DisplayName
            End If
            ' A new builder for each attachment keeps one part's headers from leaking into the
            ' next part.
            headers = New StringBuilder
            For Each oHeader As CustomHeader In oAttachment.CustomHeaders
                headers.Append(oHeader.Name & ": " & oHeader.Value & vbNewLine)
            Next
            If (headers.Length > 0) Then
                oMimePartItem.Headers = headers.ToString()
            End If
            ' A set stream wins over the file name: FlagStream is used when Stream is set,
            ' otherwise FlagFile, each OR'd onto the attachment's own MimeFlags.
            If (oMimePartItem.Stream Is Nothing) Then
                oMimePartItem.Options = oAttachment.MimeFlags Or MimePartOptions.FlagFile
            Else
                oMimePartItem.Options = oAttachment.MimeFlags Or MimePartOptions.FlagStream
            End If

            l.Attachments.Add(oMimePartItem)
        Next

        'Body Part Items
        BodyPartItems.Reset()
        For Each oBodyPartItem As BodyPartItem In BodyPartItems
            Dim oMimePartItem As New MimePartItem
            oMimePartItem.Data = oBodyPartItem.Filename
            headers = New StringBuilder
            For Each oHeader As CustomHeader In oBodyPartItem.CustomHeaders
                headers.Append(oHeader.Name & ": " & oHeader.Value & vbNewLine)
            Next
            ' The Content-ID header is always added last, wrapped in angle brackets; for example,
            ' ContentID logo1 gives "Content-ID: <logo1>".
            headers.Append("Content-ID: <" & oBodyPartItem.ContentID & ">" & vbNewLine)
            oMimePartItem.Headers = headers.ToString()
            ' Inline items are always read from their file, base64 encoded, and flagged as both
            ' attachment and inline.
            oMimePartItem.Options = MimePartOptions.FlagFile Or MimePartOptions.FlagCID Or MimePartOptions.FlagAttachment Or MimePartOptions.FlagInline
            oMimePartItem.Encoding = AttachmentEncoding.Base64
            l.Attachments.Add(oMimePartItem)
        Next

        l.Subject = Subject
        l.Priority = Priority
        l.ReplyTo = ReplyTo
        l.ReturnReceiptTo = ReturnReceiptTo

        ' Cleared so that only the parts produced below are present.
        l.BodyParts.Clear()
        'Text Body Parts
        BodyParts.Reset()
        ' The first pass adds only Plain parts and the second pass every other format. In the
        ' MimeMessage, plain text therefore always precedes HTML, enriched and XML parts, whatever
        ' the order they were added here. For example, adding HTML and then Plain produces Plain
        ' and then HTML.
        For Each oBodyPart As BodyPart In BodyParts
            If (oBodyPart.Format = BodyPartFormat.Plain) Then
                Dim oMimeBodyPart As New MimePartBody
                oMimeBodyPart.Data = oBodyPart.Body
                oMimeBodyPart.ContentType = "text/plain"
                oMimeBodyPart.CharsetEncoding = Me.CharsetEncoding
                ' The cast keeps the numeric value, so each BodyPartEncoding member carries over
                ' only through its AttachmentEncoding counterpart of the same value.
                oMimeBodyPart.Encoding = CType(oBodyPart.Encoding, AttachmentEncoding)
                headers = New StringBuilder
                For Each oHeader As CustomHeader In oBodyPart.CustomHeaders
                    headers.Append(oHeader.Name & ": " & oHeader.Value & vbNewLine)
                Next
                If (headers.Length > 0) Then
                    oMimeBodyPart.Headers = headers.ToString()
                End If
                l.BodyParts.Add(oMimeBodyPart)
            End If
        Next

        BodyParts.Reset()
        For Each oBodyPart As BodyPart In BodyParts
            If (oBodyPart.Format <> BodyPartFormat.Plain) Then
                ' Defaults to text/plain, but Plain parts never reach this pass, so only formats
                ' other than HTML, Enriched and XML keep that default.
                Dim contentType As String = "text/plain"
                Select Case oBodyPart.Format
                    Case BodyPartFormat.HTML
                        contentType = "text/html"
                    Case BodyPartFormat.Enriched
                        contentType = "text/rtf"
                    Case BodyPartFormat.XML
                        contentType = "text/xml"
                End Select
                Dim oMimeBodyPart As New MimePartBody
                oMimeBodyPart.Data = oBodyPart.Body
                oMimeBodyPart.ContentType = contentType
                oMimeBodyPart.CharsetEncoding = Me.CharsetEncoding
                oMimeBodyPart.Encoding = CType(oBodyPart.Encoding, AttachmentEncoding)
                headers = New StringBuilder
                For Each oHeader As CustomHeader In oBodyPart.CustomHeaders
                    headers.Append(oHeader.Name & ": " & oHeader.Value & vbNewLine)
                Next
                If (headers.Length > 0) Then
                    oMimeBodyPart.Headers = headers.ToString()
                End If
                l.BodyParts.Add(oMimeBodyPart)
            End If

        Next
        Return l
    End Function


    Public Property Attachments() As AttachmentCollection
        Get
            Return attachments_
        End Get
        Set(ByVal value As AttachmentCollection)
            attachments_ = value
        End Set
    End Property

    Public Property BodyPartItems() As BodyPartItemCollection
        Get
            Return bodyPartItems_
        End Get
        Set(ByVal value As BodyPartItemCollection)
            bodyPartItems_ = value
        End Set
    End Property

    Public Property BodyParts() As BodyPartCollection
        Get
            Return bodyParts_
        End Get
        Set(ByVal value As BodyPartCollection)
            bodyParts_ = value
        End Set
    End Property

    ''' <summary>
    ''' Used both to read imported text files and as the charset of every body part built in to_l.
    ''' </summary>
    Public Property CharsetEncoding() As System.Text.Encoding
        Get
            Return charsetEncoding_
        End Get
        Set(ByVal value As System.Text.Encoding)
            charsetEncoding_ = value
        End Set
    End Property

    Public Property CustomHeaders() As CustomHeaderCollection
        Get
            Return headers_
        End Get
        Set(ByVal value As CustomHeaderCollection)
            headers_ = value
        End Set
    End Property

    Public Property Flags() As OptionFlags
        Get
            Return flags_
        End Get
        Set(ByVal value As OptionFlags)
            flags_ = value
        End Set
    End Property

    Public Property From() As Address
        Get
            Return from_
        End Get
        Set(ByVal value As Address)
            from_ = value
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

    Public Property Recipients() As RecipientCollection
        Get
            Return recipients_
        End Get
        Set(ByVal value As RecipientCollection)
            recipients_ = value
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

    Public Property Subject() As String
        Get
            Return subject_
        End Get
        Set(ByVal value As String)
            subject_ = value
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

    ''' <summary>
    ''' Normalizes on write: Nothing or empty becomes the default name, and a missing .zip suffix is
    ''' appended, so "docs" becomes "docs.zip". The check is case-sensitive, so "docs.ZIP" becomes
    ''' "docs.ZIP.zip".
    ''' </summary>
    Public Property ZipFilename() As String
        Get
            Return zipFilename_
        End Get
        Set(ByVal value As String)
            If (value Is Nothing) OrElse (value = "") Then
                zipFilename_ = "zippedAttachment.zip"
            Else
                zipFilename_ = value
            End If
            If Not zipFilename_.EndsWith(".zip") Then
                zipFilename_ += ".zip"
            End If
        End Set
    End Property

End Class
End Namespace
