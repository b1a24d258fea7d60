' Navigator selection spans: Day (value 0), Week or Month.
Namespace Web.UI.DayPilot.Enums
    Public Enum NavigatorSelectMode
        Day
        Week
        Month
    End Enum
End Namespace
