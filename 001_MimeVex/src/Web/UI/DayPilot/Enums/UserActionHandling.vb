' User action handling; the comment lines between members leave values 0 to 3 unchanged.
Namespace Web.UI.DayPilot.Enums
    Public Enum UserActionHandling
        JavaScript
        'js
        PostBack
        'postback
        CallBack
        Disabled
        'none
    End Enum
End Namespace
