' Event rendering mode: Disabled (value 0) or Progressive.
Namespace Web.UI.DayPilot.Enums
    Public Enum EventRendering
        Disabled
        Progressive
    End Enum
End Namespace
