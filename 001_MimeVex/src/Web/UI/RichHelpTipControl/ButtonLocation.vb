' Button placements: TopRight (value 0), BelowContent or SetInCssStyle.
Namespace Web.UI.RichHelpTipControl
    Public Enum ButtonLocation
        TopRight
        BelowContent
        SetInCssStyle
    End Enum
End Namespace
