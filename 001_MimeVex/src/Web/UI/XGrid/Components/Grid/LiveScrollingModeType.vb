' Live scrolling modes: Peek (value 0) or Leap.
Namespace Web.UI.XGrid.Components.Grid
  Public Enum LiveScrollingModeType
    Peek
    Leap
  End Enum
End Namespace
