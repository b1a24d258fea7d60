' Built-in busy box animation images, with Custom last; TurningCircles, value 0, is the unassigned
' default.
Namespace Web.UI.BusyBox
    Public Enum ImageTemplate
        TurningCircles
        TurningArrows
        FadingCircles
        GreenBar
        GreyBar
        CircleSections
        Clock
        Email
        GearsBig
        GearsSmall
        TwoGears
        Custom
    End Enum
End Namespace
