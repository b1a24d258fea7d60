' Item state: Normal (value 0) or Disabled.
Namespace Web.UI.Toolbar
    Public Enum ToolbarItemState
        [Normal]
        Disabled
    End Enum
End Namespace
