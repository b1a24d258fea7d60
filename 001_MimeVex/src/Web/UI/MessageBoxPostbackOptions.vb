Namespace Web.UI
    ''' <summary>
    ''' Whether a button press posts the form back (raising Click) or only stores "id|text".
    ''' </summary>
    Public Enum MessageBoxPostbackOptions
        PostbackDontPostback = 0
        PostbackAlways = 1
    End Enum
End Namespace
