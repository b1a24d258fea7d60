' Sort direction; Asc is value 0, so an unset value sorts ascending.
Namespace Web.UI.XGrid.Components.Grid
  Public Enum SortOrder
    Asc
    Desc
  End Enum
End Namespace
