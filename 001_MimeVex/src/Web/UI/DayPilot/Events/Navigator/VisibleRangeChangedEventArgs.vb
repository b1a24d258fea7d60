' Arguments for a navigator visible-range change; it adds nothing to DayPilotEventArgs.
Namespace Web.UI.DayPilot.Events.Navigator
    Public Class VisibleRangeChangedEventArgs
        Inherits DayPilotEventArgs
    End Class
End Namespace
