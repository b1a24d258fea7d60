' Docking visuals; SolidOutline is value 0 and None is last.
Namespace Web.UI
    Public Enum SnapDockingStyleType
        SolidOutline
        DashedOutline
        TransparentRectangle
        Original
        Shadow
        None
    End Enum
End Namespace
