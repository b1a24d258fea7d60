' Tab layouts: Horizontal (value 0) and three vertical variants.
Namespace Web.UI
    Public Enum TabOrientation
        Horizontal
        VerticalColumn
        VerticalTopToBottom
        VerticalBottomToTop
    End Enum
End Namespace
