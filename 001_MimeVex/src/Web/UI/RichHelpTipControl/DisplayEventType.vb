' Lowercase names give the onclick and onmouseover attribute names through ToString.
Namespace Web.UI.RichHelpTipControl
    Public Enum DisplayEventType
        onclick
        onmouseover
    End Enum
End Namespace
