' Drag areas, Top or Left; Top is value 0, the default.
Namespace Web.UI.DayPilot.Enums
    Public Enum DragArea
        Top
        Left
    End Enum
End Namespace
