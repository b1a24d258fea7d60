' Busy box placements: Center (value 0), four corners, or Dock.
Namespace Web.UI.BusyBox
    Public Enum Positioning
        Center
        LeftTop
        RightTop
        LeftBottom
        RightBottom
        Dock
    End Enum
End Namespace
