' Two layers: Top (value 0) and Bottom.
Namespace Web.UI.DayPilot.Enums
    Public Enum Layer
        Top
        Bottom
    End Enum
End Namespace
