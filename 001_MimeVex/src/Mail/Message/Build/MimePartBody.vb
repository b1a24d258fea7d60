Imports System.Text

Namespace Mail.Message.Build

''' <summary>
''' Adds a character set encoding in its own field, kept apart from the inherited
''' AttachmentEncoding.
''' </summary>
Friend Class MimePartBody
    Inherits MimePart

    '    How to convert from Unicode to one of the other formats.
    Dim encoding_ As System.Text.Encoding

    Public Property CharsetEncoding() As System.Text.Encoding
        Get
            Return encoding_
        End Get
        Set(ByVal Value As System.Text.Encoding)
            encoding_ = Value
        End Set
    End Property
End Class

End Namespace
