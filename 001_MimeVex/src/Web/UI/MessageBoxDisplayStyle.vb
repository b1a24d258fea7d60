Namespace Web.UI
    ''' <summary>
    ''' DisplayBrowserDefault uses alert, confirm or prompt; the others the themed DHTML box.
    ''' </summary>
    Public Enum MessageBoxDisplayStyle
        DisplayBrowserDefault = 0
        DisplayDHTMLModal = 1
        DisplayDHTMLModeless = 2
    End Enum
End Namespace
