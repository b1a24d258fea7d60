' Date or DateTime; Date needs brackets as a Visual Basic keyword.
Namespace Web.UI.DayPilot.Enums
    Public Enum DateTimeSpec
        [Date]

        DateTime
    End Enum
End Namespace
