' Crosshair modes; Disabled is value 0, so an unset value is Disabled.
Namespace Web.UI.DayPilot.Events
    Public Enum CrosshairType
        Disabled
        Full
        Header
    End Enum
End Namespace
