' Scroll speeds; Medium comes first, so it is value 0.
Namespace Web.UI
    Public Enum SmoothScrollSpeed
        Medium
        Slow
        Fast
    End Enum
End Namespace
