' Shadow styles: Outline (value 0) or Fill.
Namespace Web.UI.DayPilot.Enums
    Public Enum ShadowType
        Outline
        Fill
    End Enum
End Namespace
