Namespace RapidSpell

Friend Class Globals
    Public Shared clientFilesFolder As String = "/MimeVex_RapidSpell_Web_Common/"
    ''' <summary>
    ''' Prefixes the shared folder; for example "x.js" gives "/MimeVex_RapidSpell_Web_Common/x.js".
    ''' </summary>
    Public Shared Function resourceURL(ByVal page As System.Web.UI.Page, ByVal name As String) As String
        Return clientFilesFolder & name
    End Function
End Class

End Namespace
