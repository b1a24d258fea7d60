Namespace RapidSpell
    ''' <summary>
    ''' Dictionary and user interface language. The names are sent to and read back from the
    ''' browser, and the main dictionary resource holds one entry per name.
    ''' </summary>
    Public Enum LanguageType
        ENGLISH = 0
    End Enum
End Namespace
