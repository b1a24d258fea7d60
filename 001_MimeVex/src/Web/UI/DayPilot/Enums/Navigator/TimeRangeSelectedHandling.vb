' Navigator selection handling; differs from the same-named Enums type, which has Hold.
Namespace Web.UI.DayPilot.Enums.Navigator
    Public Enum TimeRangeSelectedHandling
        JavaScript
        PostBack
        None
        Bind
    End Enum
End Namespace
