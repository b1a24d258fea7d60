' Toolbar item contract: an identifier and a disabled-rendering flag.
Namespace Web.UI.Toolbar
    Public Interface IToolbarItem
        Property ItemId() As String
        Property RenderDisabled() As Boolean
    End Interface
End Namespace
