' Element placements: Right (value 0), Below, None or SetInCssStyle.
Namespace Web.UI.RichHelpTipControl
    Public Enum ElementLocation
        Right
        Below
        None
        SetInCssStyle

    End Enum
End Namespace
