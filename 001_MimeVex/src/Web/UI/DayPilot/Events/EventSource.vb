' Event origin: PostBack (value 0) or CallBack.
Namespace Web.UI.DayPilot.Events
    Public Enum EventSource
        PostBack
        CallBack
    End Enum
End Namespace
