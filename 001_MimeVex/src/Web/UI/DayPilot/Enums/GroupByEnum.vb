' Grouping units Hour through Month, then None with value 4.
Namespace Web.UI.DayPilot.Enums
    Public Enum GroupByEnum
        Hour
        Day
        Week
        Month
        None
    End Enum
End Namespace
