' Docking sides for the busy box; Auto, value 0, is the unassigned default.
Namespace Web.UI.BusyBox
    Public Enum Dockings
        Auto
        Top
        Right
        Bottom
        Left
    End Enum
End Namespace
