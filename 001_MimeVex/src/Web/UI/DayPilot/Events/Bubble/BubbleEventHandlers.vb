' Delegate signatures for the bubble render events, each taking the sender and a typed argument
' object. RenderEventHandler takes RenderEventArgs rather than a type with Bubble in its name.
Namespace Web.UI.DayPilot.Events.Bubble
    Public Delegate Sub RenderCellBubbleHandler(ByVal sender As Object, ByVal e As RenderCellBubbleEventArgs)
    Public Delegate Sub RenderEventBubbleHandler(ByVal sender As Object, ByVal e As RenderEventBubbleEventArgs)
    Public Delegate Sub RenderEventHandler(ByVal sender As Object, ByVal e As RenderEventArgs)
    Public Delegate Sub RenderResourceBubbleHandler(ByVal sender As Object, ByVal e As RenderResourceBubbleEventArgs)
    Public Delegate Sub RenderTimeBubbleHandler(ByVal sender As Object, ByVal e As RenderTimeBubbleEventArgs)
End Namespace
