' Height modes; Fixed is value 0, so unset settings mean Fixed.
Namespace Web.UI.DayPilot.Enums
    Public Enum HeightSpecEnum
        Fixed
        Full
        BusinessHours
        BusinessHoursNoScroll
    End Enum
End Namespace
