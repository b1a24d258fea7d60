' Sunday to Saturday take values 0 to 6, as System.DayOfWeek does; Auto is 7.
Namespace Web.UI.DayPilot.Enums
    Public Enum WeekStartsEnum
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
        Auto
    End Enum
End Namespace
