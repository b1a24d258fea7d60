Namespace Mail.Message.Build

'Represents a collection of Mime attachment objects
Friend Class MimePartItemCollection
    Inherits MimeVex.Mail.Common.Collection

#Region "Public Methods"

    Public Sub Add(ByVal i As MimePartItem)
        pArray.Add(i)
    End Sub

    ''' <summary>
    ''' Uses the string as the part's data, sets Options to Filename and the encoding to Base64, and
    ''' leaves DisplayName unset; the part is then added through the MimePartItem overload.
    ''' </summary>
    Public Sub Add(ByVal s As String)
        Dim part As New MimePartItem
        part.Data = s
        part.Options = MimePartOptions.Filename
        part.Encoding = AttachmentEncoding.Base64
        Add(part)
    End Sub

    ''' <summary>
    ''' Same as the one-argument overload, but also sets DisplayName to name.
    ''' </summary>
    Public Sub Add(ByVal s As String, ByVal name As String)
        Dim part As New MimePartItem
        part.Data = s
        part.DisplayName = name
        part.Options = MimePartOptions.Filename
        part.Encoding = AttachmentEncoding.Base64
        Add(part)
    End Sub

#End Region

End Class

End Namespace
