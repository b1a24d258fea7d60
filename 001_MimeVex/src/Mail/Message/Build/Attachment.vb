Imports System.IO

Namespace Mail.Message.Build
    ''' <summary>
    ''' File or stream sent as an attachment, base64 encoded unless Encoding says otherwise.
    ''' </summary>
    Public Class Attachment
        ''' <summary>
        ''' Each constructor sets only one source: the file constructor leaves stream_ Nothing, and
        ''' the stream constructor leaves filename_ Nothing; the setters below can later change
        ''' either one.
        ''' </summary>
        Private filename_ As String
        Private stream_ As Stream
        ''' <summary>
        ''' Both constructors start with Base64, so quoted-printable is used only when Encoding is
        ''' set afterwards.
        ''' </summary>
        Private encoding_ As AttachmentEncoding = AttachmentEncoding.Base64
        Private displayName_ As String
        ''' <summary>
        ''' Each attachment starts with its own empty header collection; the setter accepts any
        ''' value, including Nothing, which CustomHeaders then returns.
        ''' </summary>
        Private headers_ As New CustomHeaderCollection

        Public Sub New(ByVal Filename As String)
            filename_ = Filename
        End Sub

        ''' <summary>
        ''' A stream-based attachment has no file name, so DisplayName is the only name it carries.
        ''' </summary>
        Public Sub New(ByVal Stream As Stream, ByVal DisplayName As String)
            stream_ = Stream
            displayName_ = DisplayName
        End Sub

        Public Property Filename() As String
            Get
                Return filename_
            End Get
            Set(ByVal value As String)
                filename_ = value
            End Set
        End Property

        Public Property Stream() As Stream
            Get
                Return stream_
            End Get
            Set(ByVal value As Stream)
                stream_ = value
            End Set
        End Property

        Public Property Encoding() As AttachmentEncoding
            Get
                Return encoding_
            End Get
            Set(ByVal value As AttachmentEncoding)
                encoding_ = value
            End Set
        End Property

        Public Property DisplayName() As String
            Get
                Return displayName_
            End Get
            Set(ByVal value As String)
                displayName_ = value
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

        ''' <summary>
        ''' Returns FlagAttachment alone, whatever the source is; neither the FlagFile nor the
        ''' FlagStream bit is part of this value.
        ''' </summary>
        Friend ReadOnly Property MimeFlags() As MimePartOptions
            Get
                Return MimePartOptions.FlagAttachment
            End Get
        End Property
    End Class

    Public Class AttachmentCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal AttachmentObj As Attachment)
            ' The object is stored as given, so changes made to it after Add are seen by whatever
            ' reads the collection later.
            pArray.Add(AttachmentObj)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Attachment
            Get
                ' CType throws InvalidCastException if the stored entry is not an Attachment.
                Return CType(pArray(index), Attachment)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Image or other file shown inside the body, referred to as "cid:" &amp; ContentID.
    ''' </summary>
    Public Class BodyPartItem
        Private filename_ As String
        Private contentID_ As String
        Private headers_ As New CustomHeaderCollection

        ''' <summary>
        ''' Unlike Attachment, a body part item only has a file source: there is no stream
        ''' constructor or stream property.
        ''' </summary>
        Public Sub New(ByVal Filename As String, ByVal ContentID As String)
            filename_ = Filename
            contentID_ = ContentID
        End Sub

        Public Property Filename() As String
            Get
                Return filename_
            End Get
            Set(ByVal value As String)
                filename_ = value
            End Set
        End Property

        Public Property ContentID() As String
            Get
                Return contentID_
            End Get
            Set(ByVal value As String)
                contentID_ = value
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
    End Class

    Public Class BodyPartItemCollection
        Inherits MimeVex.Mail.Common.Collection

        ''' <summary>
        ''' Builds the item itself from the two strings, so only file-based items with a Content-ID
        ''' can enter through this collection.
        ''' </summary>
        Public Sub Add(ByVal Filename As String, ByVal ContentID As String)
            pArray.Add(New BodyPartItem(Filename, ContentID))
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As BodyPartItem
            Get
                Return CType(pArray(index), BodyPartItem)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Body parts are kept in the order they were added; MimeMessage copies them in that order, so
    ''' the first entry is the one written when a message has a single body.
    ''' </summary>
    Friend Class MimePartBodyCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal part As MimePartBody)
            pArray.Add(part)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As MimePartBody
            Get
                ' CType throws InvalidCastException if the stored entry is not a MimePartBody.
                Return CType(pArray(index), MimePartBody)
            End Get
        End Property
    End Class
End Namespace
