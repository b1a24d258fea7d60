' Hover handling: Disabled (value 0, the default) or Bubble.
Namespace Web.UI.DayPilot.Enums
    Public Enum EventHoverHandlingEnum
        Disabled    'none
        Bubble      'bubble
    End Enum
End Namespace
