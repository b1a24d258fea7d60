' Declares one delegate type per control event, each taking the sender and an argument object
' specific to that event. The Events.Month namespace declares delegates with the same three
' Before*Render names, so code that imports both namespaces has to qualify those names to pick
' one.
Namespace Web.UI.DayPilot.Events
    Public Delegate Sub BeforeCellRenderEventHandler(ByVal sender As Object, ByVal e As BeforeCellRenderEventArgs)
    Public Delegate Sub BeforeEventRenderEventHandler(ByVal sender As Object, ByVal e As BeforeEventRenderEventArgs)
    Public Delegate Sub BeforeHeaderRenderEventHandler(ByVal sender As Object, ByVal e As BeforeHeaderRenderEventArgs)
    Public Delegate Sub BeforeTimeHeaderRenderEventHandler(ByVal sender As Object, ByVal e As BeforeTimeHeaderRenderEventArgs)
    Public Delegate Sub BubbleRenderContentEventHandler(ByVal sender As Object, ByVal e As BubbleRenderContentEventArgs)
    ''' <summary>
    ''' System.Web.UI.WebControls also declares CommandEventHandler and CommandEventArgs, so files
    ''' importing that namespace must qualify these names.
    ''' </summary>
    Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
    Public Delegate Sub EventClickEventHandler(ByVal sender As Object, ByVal e As EventClickEventArgs)
    Public Delegate Sub EventDeleteEventHandler(ByVal sender As Object, ByVal e As EventDeleteEventArgs)
    Public Delegate Sub EventEditEventHandler(ByVal sender As Object, ByVal e As EventEditEventArgs)
    Public Delegate Sub EventMenuClickEventHandler(ByVal sender As Object, ByVal e As EventMenuClickEventArgs)
    Public Delegate Sub EventMoveEventHandler(ByVal sender As Object, ByVal e As EventMoveEventArgs)
    Public Delegate Sub EventResizeEventHandler(ByVal sender As Object, ByVal e As EventResizeEventArgs)
    Public Delegate Sub EventRightClickEventHandler(ByVal sender As Object, ByVal e As EventRightClickEventArgs)
    ''' <summary>
    ''' The only delegate here whose argument is the general DayPilotEventArgs instead of a type
    ''' named after its own event.
    ''' </summary>
    Public Delegate Sub EventSelectEventHandler(ByVal sender As Object, ByVal e As DayPilotEventArgs)
    Public Delegate Sub HeaderClickEventHandler(ByVal sender As Object, ByVal e As HeaderClickEventArgs)
    Public Delegate Sub LoadNodeEventHandler(ByVal sender As Object, ByVal e As LoadNodeEventArgs)
    Public Delegate Sub RefreshEventHandler(ByVal sender As Object, ByVal e As RefreshEventArgs)
    Public Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As ScrollEventArgs)
    Public Delegate Sub TimeRangeDoubleClickEventHandler(ByVal sender As Object, ByVal e As TimeRangeDoubleClickEventArgs)
    Public Delegate Sub TimeRangeMenuClickEventHandler(ByVal sender As Object, ByVal e As TimeRangeMenuClickEventArgs)
    Public Delegate Sub TimeRangeSelectedEventHandler(ByVal sender As Object, ByVal e As TimeRangeSelectedEventArgs)
End Namespace
