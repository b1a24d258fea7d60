' Stacking unit: Row (value 0) or Cell.
Namespace Web.UI.DayPilot.Enums
    Public Enum StackingMode
        Row
        Cell
    End Enum
End Namespace
