' Orientation: Horizontal (value 0) or Vertical.
Namespace Web.UI.Processer
    Public Enum Layout
        Horizontal
        Vertical
    End Enum
End Namespace
