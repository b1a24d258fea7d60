' Delegate for resource header menu clicks, taking sender and typed arguments.
Namespace Web.UI.DayPilot.Events.Scheduler
    Public Delegate Sub ResourceHeaderMenuClickEventHandler(ByVal sender As Object, ByVal e As ResourceHeaderMenuClickEventArgs)
End Namespace
