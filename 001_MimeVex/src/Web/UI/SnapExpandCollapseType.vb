' Names two expand or collapse modes, animated and instant, as integers.
Namespace Web.UI
Public Enum SnapExpandCollapseType
    ''' <summary>
    ''' Zero, so an unset value of this enum means Animated.
    ''' </summary>
    Animated = 0
    Instant = 1
End Enum
End Namespace
