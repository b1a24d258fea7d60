' Delegate for visible-range changes, taking sender and VisibleRangeChangedEventArgs.
Namespace Web.UI.DayPilot.Events.Navigator
    Public Delegate Sub VisibleRangeChangedEventHandler(ByVal sender As Object, ByVal e As VisibleRangeChangedEventArgs)
End Namespace
