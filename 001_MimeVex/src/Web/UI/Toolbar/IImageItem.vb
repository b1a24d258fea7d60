' Contract for items with normal, disabled and rollover image URLs.
Namespace Web.UI.Toolbar
    Public Interface IImageItem
        Property ImageUrl() As String
        Property DisabledImageUrl() As String
        Property RollOverImageUrl() As String
    End Interface
End Namespace
