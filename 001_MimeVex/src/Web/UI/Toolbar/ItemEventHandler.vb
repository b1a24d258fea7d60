' The handler receives only the toolbar item, with no sender argument.
Namespace Web.UI.Toolbar
    Public Delegate Sub ItemEventHandler(ByVal item As ToolbarItem)
End Namespace
