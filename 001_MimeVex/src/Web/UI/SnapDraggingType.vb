' Drag constraint: FreeStyle (value 0), Horizontal, Vertical or None.
Namespace Web.UI
    Public Enum SnapDraggingType
        FreeStyle
        Horizontal
        Vertical
        None
    End Enum
End Namespace
