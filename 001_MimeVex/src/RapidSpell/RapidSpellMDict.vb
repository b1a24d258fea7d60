Namespace RapidSpell
    ''' <summary>
    ''' Anchor of the main dictionary resources (RapidSpellMDict.resx): one Byte() entry per
    ''' LanguageType name, a UTF-8 word list with one word a line.
    ''' </summary>
    Friend Class RapidSpellMDict
    End Class
End Namespace
