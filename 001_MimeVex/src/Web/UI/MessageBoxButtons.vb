Namespace Web.UI
    ''' <summary>
    ''' The numbers go to the client (messageBoxButton) and come back as "id|text" on postback.
    ''' </summary>
    Public Enum MessageBoxButtons
        ButtonUndefined = 0
        Button1 = 1
        Button2 = 2
        Button3 = 3
        Button4 = 4
        ButtonClose = 5
    End Enum
End Namespace
