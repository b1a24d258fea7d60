' Busy box text and image arrangements; Classic is value 0.
Namespace Web.UI.BusyBox
    Public Enum LayoutStyle
        Classic
        ClassicBottomImage
        ImageOnly
        TextOnly
    End Enum
End Namespace
