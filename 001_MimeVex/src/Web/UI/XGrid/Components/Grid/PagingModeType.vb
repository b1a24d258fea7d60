' Paging modes; None is value 0, the unassigned default.
Namespace Web.UI.XGrid.Components.Grid
  Public Enum PagingModeType
    None
    Standard
    LiveScrolling
  End Enum
End Namespace
