' Resize modes; None is value 0, the unassigned default.
Namespace Web.UI
    Public Enum SnapResizingType
        None
        FreeStyle
        Corners
        Horizontal
        Vertical
    End Enum
End Namespace
