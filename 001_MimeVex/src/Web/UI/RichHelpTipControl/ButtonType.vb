' Button kinds: Button (value 0), Link, Image or None.
Namespace Web.UI.RichHelpTipControl
    Public Enum ButtonType
        [Button]
        Link
        Image
        None
    End Enum
End Namespace
