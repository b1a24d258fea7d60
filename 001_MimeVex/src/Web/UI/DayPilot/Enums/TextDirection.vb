' Text direction as Auto (value 0), RTL or LTR.
Namespace Web.UI.DayPilot.Enums
    Public Enum TextDirection
        Auto
        RTL
        LTR
    End Enum
End Namespace
