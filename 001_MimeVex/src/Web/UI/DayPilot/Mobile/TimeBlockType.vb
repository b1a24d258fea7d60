' Time block kinds, Event or Break; Event needs brackets as a keyword.
Namespace Web.UI.DayPilot.Mobile
    Friend Enum TimeBlockType
        [Event]
        [Break]
    End Enum
End Namespace
