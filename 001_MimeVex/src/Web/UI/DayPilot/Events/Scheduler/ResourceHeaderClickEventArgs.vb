' Holds the resource header click delegate, taking sender and ResourceHeaderClickEventArgs.
Namespace Web.UI.DayPilot.Events.Scheduler
#Region "Firing Event Handler"
    Public Delegate Sub ResourceHeaderClickEventHandler(ByVal sender As Object, ByVal e As ResourceHeaderClickEventArgs)

#End Region
End Namespace
