Namespace Mail.Message.Parse
    ''' <summary>
    ''' The values are ordinal, not bit flags, so a part has exactly one format.
    ''' </summary>
    Public Enum BodyPartFormat
        Unknown = 0
        Text = 1
        HTML = 2
        RTF = 3
        XML = 4
        Enriched = 5
    End Enum

    ''' <summary>
    ''' Each value is a distinct power of two, so flags combine with Or and are tested with And. For
    ''' example, HTML Or Attachment = 34.
    ''' </summary>
    <Flags()> Public Enum EmailMessagePartFlags
        None = 0
        Text = 1
        HTML = 2
        RTF = 4
        XML = 8
        Enriched = 16
        Attachment = 32
        NonMimeAttachment = 64
        RelatedToBody = 128
        RFC822 = 256
        Multipart = 512
    End Enum

    ''' <summary>
    ''' nSize and Length are plain public fields with no checks. Whoever fills them must keep them
    ''' within the stream.
    ''' </summary>
    Friend Class BodyPoint
        ''' <summary>Offset of the piece in the message stream.</summary>
        Public nSize As Long
        Public Length As Long
    End Class

    Public Class InputStreamException
        Inherits Exception
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Public Sub New(ByVal Description As String, ByVal Inner As Exception)
            MyBase.New(Description, Inner)
        End Sub
    End Class

    Friend Class Compare
        ''' <summary>Case-insensitive; False when either is Nothing.</summary>
        Public Shared Function contains(ByVal a As String, ByVal b As String) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return False
            ' IndexOf uses an ordinal, case-insensitive comparison. An empty b matches any
            ' non-Nothing a.
            Return a.IndexOf(b, StringComparison.OrdinalIgnoreCase) <> -1
        End Function
    End Class
End Namespace
