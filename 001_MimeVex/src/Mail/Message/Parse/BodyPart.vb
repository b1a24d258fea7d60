' Wraps a parsed EmailMessagePart as a readable body. The text is decoded on first access and
' cached, the charset comes straight from the part, and Format maps the part's flags to a
' BodyPartFormat.
Imports MimeVex.Mail.Common
Imports MimeVex.Mail.Pop3

Namespace Mail.Message.Parse

Public Class BodyPart
    Private bodyText_ As String
    Private emailMessagePart_ As EmailMessagePart
    Public Sub New(ByVal part As EmailMessagePart)
        emailMessagePart_ = part
        bodyText_ = Nothing
    End Sub
    Public ReadOnly Property BodyText() As String
        Get
            If bodyText_ Is Nothing Then
                ' The field is passed to DecodePart to receive the decoded text. While the field
                ' stays Nothing, each read calls DecodePart again.
                emailMessagePart_.DecodePart(bodyText_)
            End If
            Return bodyText_
        End Get
    End Property
    Public ReadOnly Property Charset() As String
        Get
            Return emailMessagePart_.Charset
        End Get
    End Property
    Public ReadOnly Property EmailMessagePart() As EmailMessagePart
        Get
            Return emailMessagePart_
        End Get
    End Property

    Public ReadOnly Property Format() As BodyPartFormat
        Get
            ' Select Case compares flags_ for exact equality, so a value that matches none of the
            ' five cases, including one with extra bits set, yields Unknown.
            Select Case emailMessagePart_.flags_
                Case EmailMessagePartFlags.Text
                    Return BodyPartFormat.Text
                Case EmailMessagePartFlags.HTML
                    Return BodyPartFormat.HTML
                Case EmailMessagePartFlags.RTF
                    Return BodyPartFormat.RTF
                Case EmailMessagePartFlags.XML
                    Return BodyPartFormat.XML
                Case EmailMessagePartFlags.Enriched
                    Return BodyPartFormat.Enriched
                Case Else
                    Return BodyPartFormat.Unknown
            End Select
        End Get
    End Property
End Class

End Namespace
