' Clock formats; Auto is last, so value 0 means Clock12Hours.
Namespace Web.UI.DayPilot.Enums
    Public Enum TimeFormat
        Clock12Hours
        Clock24Hours
        Auto
    End Enum
End Namespace
