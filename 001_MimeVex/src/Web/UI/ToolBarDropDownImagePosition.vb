' Drop-down image side: Left (value 0) or Right.
Namespace Web.UI
    Public Enum ToolBarDropDownImagePosition
        Left
        Right
    End Enum
End Namespace
