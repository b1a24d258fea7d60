Namespace Web.UI.DayPilot.Events
    ' Arguments of the delegates in EventHandlers.vb. Their members come with the control that
    ' raises them, which is not part of this library.
    Public Class BeforeEventRenderEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' This derives from EventArgs directly, so unlike EventDeleteEventArgs and the classes after
    ''' it, it carries no posted JSON data.
    ''' </summary>
    Public Class BeforeHeaderRenderEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeTimeHeaderRenderEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' This derives from plain EventArgs, not Bubble.RenderEventArgs, so it has no sourceUniqueID.
    ''' </summary>
    Public Class BubbleRenderContentEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' From here on, each class derives from DayPilotEventArgs and inherits its Friend data field,
    ''' the JSON payload posted for the user action.
    ''' </summary>
    Public Class EventDeleteEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class EventEditEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class EventMoveEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class EventResizeEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class EventRightClickEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class RefreshEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class ScrollEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class TimeRangeDoubleClickEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class TimeRangeMenuClickEventArgs
        Inherits DayPilotEventArgs
    End Class
End Namespace

Namespace Web.UI.DayPilot.Events.Scheduler
    ''' <summary>
    ''' The scheduler's resource-header arguments inherit the same JSON data field.
    ''' </summary>
    Public Class ResourceHeaderClickEventArgs
        Inherits DayPilotEventArgs
    End Class

    Public Class ResourceHeaderMenuClickEventArgs
        Inherits DayPilotEventArgs
    End Class
End Namespace

Namespace Web.UI.DayPilot.Events.Bubble
    ''' <summary>
    ''' Base of the bubble render arguments; sourceUniqueID names the control that asked.
    ''' </summary>
    Public Class RenderEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The field is Friend, so only this assembly and the test assembly granted
        ''' InternalsVisibleTo can set or read it.
        ''' </summary>
        Friend sourceUniqueID As String
    End Class

    ''' <summary>
    ''' The three bubble argument classes add nothing of their own; each inherits sourceUniqueID.
    ''' </summary>
    Public Class RenderCellBubbleEventArgs
        Inherits RenderEventArgs
    End Class

    Public Class RenderEventBubbleEventArgs
        Inherits RenderEventArgs
    End Class

    Public Class RenderTimeBubbleEventArgs
        Inherits RenderEventArgs
    End Class
End Namespace
