' Implementers raise ItemSubmitted, passing the submitted ToolbarItem.
Namespace Web.UI.Toolbar
    Public Interface IPostBackToolbarItem
        Event ItemSubmitted As ItemEventHandler
    End Interface
End Namespace
