' Suggestion depth levels Low, Medium and High, valued 0 to 2.
Namespace Web.UI
    Public Enum SpellSuggestionDepthType
        Low
        Medium
        High
    End Enum
End Namespace
