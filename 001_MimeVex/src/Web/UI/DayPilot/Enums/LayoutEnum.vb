' Layout choice of Auto (value 0), DivBased or TableBased.
Namespace Web.UI.DayPilot.Enums
    Public Enum LayoutEnum
        Auto
        DivBased
        TableBased
    End Enum
End Namespace
