' Text and image arrangements; ImageAboveText is value 0.
Namespace Web.UI
    Public Enum ToolBarTextImageRelation
        ImageAboveText
        ImageBeforeText
        ImageOnly
        TextAboveImage
        TextBeforeImage
        TextOnly
    End Enum
End Namespace
