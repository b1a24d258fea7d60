' Value label placement; Top is value 0, the unassigned default.
Namespace Web.UI
    Public Enum SliderValueLabelPosition
        Top
        Bottom
        Left
        Right
    End Enum
End Namespace
