' Property kinds: Font (value 0), Numeric, Image, Size or Point.
Namespace Win.UI.SizeLib
    Public Enum PropertyType
        Font
        Numeric
        Image
        Size
        Point
    End Enum
End Namespace
