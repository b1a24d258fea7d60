' Friend-only callback actions: None (value 0), Events or Refresh.
Namespace Web.UI.DayPilot.Events
    Friend Enum CallBackAction
        None
        Events
        Refresh
    End Enum
End Namespace
