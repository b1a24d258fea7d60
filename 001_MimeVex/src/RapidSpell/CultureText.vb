Namespace RapidSpell

    ''' <summary>
    ''' User interface texts by language. The keys are the English texts; a text with no entry
    ''' in the language is returned unchanged.
    ''' </summary>
    Friend Class CultureText

        Public Shared Function [Get](ByVal text As String, ByVal lang As LanguageType) As String
            ' ENGLISH, the only language, uses the keys themselves.
            Return text
        End Function
    End Class
End Namespace
