' View kind: Days (value 0) or Resources.
Namespace Web.UI.DayPilot.Enums
    Public Enum ViewTypeEnum
        Days
        Resources
    End Enum
End Namespace
