' Month-view render delegates reusing the Events namespace delegate names; qualify them when both
' namespaces are imported.
Namespace Web.UI.DayPilot.Events.Month
    Public Delegate Sub BeforeCellRenderEventHandler(ByVal sender As Object, ByVal e As BeforeCellRenderEventArgs)
    Public Delegate Sub BeforeEventRenderEventHandler(ByVal sender As Object, ByVal e As BeforeEventRenderEventArgs)
    Public Delegate Sub BeforeHeaderRenderEventHandler(ByVal sender As Object, ByVal e As BeforeHeaderRenderEventArgs)
End Namespace
