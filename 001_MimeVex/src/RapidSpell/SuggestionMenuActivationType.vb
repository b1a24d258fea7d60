Namespace RapidSpell
    ''' <summary>
    ''' How the user opens the suggestions menu over a marked word.
    ''' </summary>
    Public Enum SuggestionMenuActivationType
        SingleClick = 0
        DoubleClick = 1
    End Enum
End Namespace
