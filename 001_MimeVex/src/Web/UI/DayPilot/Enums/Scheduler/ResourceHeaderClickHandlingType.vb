Namespace Web.UI.DayPilot.Enums.Scheduler
    ''' <summary>
    ''' Disabled is zero here, unlike EventClickHandlingEnum, where JavaScript is zero.
    ''' </summary>
    Public Enum ResourceHeaderClickHandlingType
        Disabled 'Click is not handled
        CallBack 'Use callback to update scheduler
        PostBack 'Use full postback
        JavaScript 'Execute JavaScript code after .NET Click handler is executed
    End Enum
End Namespace
