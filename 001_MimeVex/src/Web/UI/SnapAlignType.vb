' Default, bracketed as a keyword, is value 0; the nine positions follow, top row first.
Namespace Web.UI
    Public Enum SnapAlignType
        [Default]
        TopLeft
        TopCentre
        TopRight
        BottomLeft
        BottomCentre
        BottomRight
        MiddleLeft
        MiddleCentre
        MiddleRight
    End Enum
End Namespace
