' Section break kinds named after the HTML P and BR tags.
Namespace Web.UI.RichHelpTipControl
    Public Enum SectionBreak
        P
        BR
    End Enum
End Namespace
