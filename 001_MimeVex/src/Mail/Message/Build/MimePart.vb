' Holds one MIME part being built for an outgoing message: its content type, encoding, extra
' header text and content. Options decides where the content comes from: a Stream, the file named
' in Data, or Data itself as a string. Length reports the content size following that same choice.
Imports System.IO

Imports MimeVex.Mail.Common
Imports MimeVex.Mail.Smtp

Namespace Mail.Message.Build

Friend Class MimePart
    Dim contentType_ As String

    '    Contains the data for MimePart.  This may be a string or the name of a file.
    Protected data_ As String

    '    How to encode data contained in a part.
    Dim encoding_ As AttachmentEncoding

    '    Any headers for this part.
    Dim headers_ As String

    ''' <summary>
    ''' Flag set that selects the content source. Length checks Stream before Filename, so Stream
    ''' wins when both flags are set.
    ''' </summary>
    Dim options_ As MimePartOptions

    '    If the Stream option is used, read from here.
    Protected stream_ As Stream

    Public Property ContentType() As String
        Get
            Return contentType_
        End Get
        Set(ByVal Value As String)
            contentType_ = Value
        End Set
    End Property

    Public Overridable Property Data() As String
        Get
            Return data_
        End Get
        Set(ByVal Value As String)
            data_ = Value
        End Set
    End Property

    Public Property Encoding() As AttachmentEncoding
        Get
            Return encoding_
        End Get
        Set(ByVal Value As AttachmentEncoding)
            encoding_ = Value
        End Set
    End Property

    Public Property Headers() As String
        Get
            Return headers_
        End Get
        Set(ByVal Value As String)
            headers_ = Value
        End Set
    End Property

    Public ReadOnly Property Length() As Long
        Get
            ' With neither flag set, data_ is treated as literal content.
            If (options_ And MimePartOptions.Stream) <> 0 Then
                Return stream_.Length
            Else
                If (options_ And MimePartOptions.Filename) <> 0 Then
                    Try
                        ' FileInfo.Length is the file's size on disk. Any failure, such as a
                        ' missing file, is rethrown as an SMTPInnerException that names the path.
                        Dim fi As FileInfo = New FileInfo(data_)
                        Return fi.Length
                    Catch
                        Throw New SMTPInnerException("Error opening file: " + data_)
                    End Try
                Else
                    ' For string content this is a character count, not the size after encoding.
                    Return data_.Length
                End If
            End If
        End Get
    End Property

    Public Property Options() As MimePartOptions
        Get
            Return options_
        End Get
        Set(ByVal Value As MimePartOptions)
            options_ = Value
        End Set
    End Property

    Public Property Stream() As Stream
        Get
            Return stream_
        End Get
        Set(ByVal Value As Stream)
            stream_ = Value
        End Set
    End Property


End Class

End Namespace
