' Corner styles, Regular or Rounded; Regular is value 0.
Namespace Web.UI.DayPilot.Enums
    Public Enum CornerShape
        Regular
        Rounded
    End Enum
End Namespace
