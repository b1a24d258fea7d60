' Only Left (value 0) and Center; there is no Right member.
Namespace Web.UI.DayPilot.Enums
    Public Enum TextAlignment
        Left
        Center
    End Enum
End Namespace
