' Grid request kinds; Get is bracketed as a keyword, and None is last.
Namespace Web.UI.XGrid.Components.Grid
  Public Enum GridRequestType
    [Get]
    Save
    None
  End Enum
End Namespace
