' Menu item actions; NavigateUrl is value 0, the unassigned default.
Namespace Web.UI.DayPilot
    Public Enum MenuItemAction
        NavigateUrl
        JavaScript
        CallBack
        PostBack
    End Enum
End Namespace
