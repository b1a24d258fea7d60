' Transition effects; None is value 0. Each Iris shape is followed by its In variant, and the four
' Wipe directions come last.
Namespace Web.UI
    Public Enum TransitionType
        None
        Custom
        Dissolve
        Fade
        IrisCircle
        IrisCircleIn
        IrisCross
        IrisCrossIn
        IrisDiamond
        IrisDiamondIn
        IrisPlus
        IrisPlusIn
        IrisSquare
        IrisSquareIn
        IrisStar
        IrisStarIn
        Pixelate
        Wheel2
        Wheel8
        WipeDown
        WipeLeft
        WipeRight
        WipeUp
    End Enum
End Namespace
