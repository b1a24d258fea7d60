' When boxes are used; Always is value 0, the default.
Namespace Web.UI.DayPilot.Enums
    Public Enum UseBoxesEnum
        Always
        ShortEventsOnly
        Never
    End Enum
End Namespace
