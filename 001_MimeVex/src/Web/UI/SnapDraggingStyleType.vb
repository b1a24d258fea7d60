' Dragging visuals; Original is value 0 here, unlike in the docking enum.
Namespace Web.UI
    Public Enum SnapDraggingStyleType
        Original
        SolidOutline
        DashedOutline
        GhostCopy
        TransparentRectangle
        Shadow
        None
    End Enum
End Namespace
