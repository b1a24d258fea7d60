' Slider orientation; Vertical is value 0, so unset means Vertical.
Namespace Web.UI
    Public Enum SliderOientation
        Vertical
        Horizontal
    End Enum
End Namespace
