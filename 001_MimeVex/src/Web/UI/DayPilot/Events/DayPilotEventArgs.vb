Namespace Web.UI.DayPilot.Events
    ''' <summary>
    ''' Base of the user-action arguments. The posted JSON payload stays available through data.
    ''' </summary>
    Public Class DayPilotEventArgs
        Inherits EventArgs

        Friend data As Json.JsonData
    End Class
End Namespace
