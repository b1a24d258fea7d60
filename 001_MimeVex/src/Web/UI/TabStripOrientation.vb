' Four strip orientations; HorizontalTopToBottom is value 0.
Namespace Web.UI
    Public Enum TabStripOrientation
        HorizontalTopToBottom
        HorizontalBottomToTop
        VerticalLeftToRight
        VerticalRightToLeft
    End Enum
End Namespace
