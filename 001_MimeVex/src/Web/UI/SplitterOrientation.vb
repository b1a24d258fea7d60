' Splitter orientation: Horizontal (value 0) or Vertical.
Namespace Web.UI
    Public Enum SplitterOrientation
        Horizontal
        Vertical
    End Enum
End Namespace
