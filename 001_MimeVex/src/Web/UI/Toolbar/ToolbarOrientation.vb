' Toolbar orientation: Horizontal (value 0) or Vertical.
Namespace Web.UI.Toolbar
    Public Enum ToolbarOrientation
        Horizontal
        Vertical
    End Enum
End Namespace
