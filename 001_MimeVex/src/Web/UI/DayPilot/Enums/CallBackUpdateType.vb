Namespace Web.UI.DayPilot.Enums
    ''' <summary>
    ''' Ordered by how much is refreshed, from None (0) up to Full (2).
    ''' </summary>
    Public Enum CallBackUpdateType
        None        'don't update
        EventsOnly  'update events (progress indicator is displayed)
        Full        'update whole control (flickering)
    End Enum
End Namespace
