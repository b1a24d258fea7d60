Namespace RapidSpell

Friend Class Globals
    Public Shared clientFilesFolder As String = "/MimeVex_RapidSpell_Web_Common/"
    ''' <summary>
    ''' Prefixes the shared folder; for example "x.js" gives "/MimeVex_RapidSpell_Web_Common/x.js".
    ''' </summary>
    Public Shared Function resourceURL(ByVal page As System.Web.UI.Page, ByVal name As String) As String
        Return clientFilesFolder & name
    End Function
    ''' <summary>
    ''' A dictionary path the client posted, taken only when it lies inside the application's folder.
    ''' </summary>
    Public Shared Function appFilePath(ByVal page As System.Web.UI.Page, ByVal path As String) As String
        If Not System.IO.Path.GetFullPath(path).StartsWith(page.Request.PhysicalApplicationPath, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("The dictionary file is not inside the application's folder.")
        End If
        Return path
    End Function
End Class

End Namespace
