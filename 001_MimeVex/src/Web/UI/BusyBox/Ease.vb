' Busy box easing curves; BackBoth is value 0, the unassigned default.
Namespace Web.UI.BusyBox
    Public Enum Ease
        BackBoth
        BackIn
        BackOut
        EaseBoth
        EaseNone
        EaseIn
        EaseOut
    End Enum
End Namespace
