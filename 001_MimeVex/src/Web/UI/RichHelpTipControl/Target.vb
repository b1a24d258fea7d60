' Names mirror HTML link targets; names starting with an underscore are not CLS-compliant, hence
' the attribute.
Namespace Web.UI.RichHelpTipControl
    <CLSCompliant(False)> _
    Public Enum Target
        _blank
        _self
        _parent
    End Enum
End Namespace
