' Scale kinds: XScale (value 0), YScale or FontScale.
Namespace Win.UI.SizeLib
    Public Enum ScaleType
        XScale
        YScale
        FontScale
    End Enum
End Namespace
