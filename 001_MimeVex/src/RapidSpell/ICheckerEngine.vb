Imports System.IO

Namespace RapidSpell
    ''' <summary>
    ''' A spell checking engine as the controls drive it: set the options, Check(text), then
    ''' NextBadWord until Nothing, with FindSuggestions for each bad word.
    ''' </summary>
    Public Interface ICheckerEngine
        ''' <summary>
        ''' Defines the spell-checking engine as the controls drive it. Options and dictionaries are
        ''' set first. Check loads a text, and NextBadWord then walks it, exposing each hit as
        ''' CurrentBadWord. FindSuggestions and ChangeBadWord act on that current word, so they
        ''' depend on the most recent NextBadWord. In RapidSpellChecker both throw
        ''' NoCurrentBadWordException when there is none.
        ''' </summary>
        Function LookUp(ByVal word As String) As Boolean
        ''' <summary>
        ''' Returns Nothing when the rest of the text holds no bad word.
        ''' </summary>
        Function NextBadWord() As BadWord
        ''' <summary>
        ''' Moves the point from which NextBadWord continues scanning.
        ''' </summary>
        Sub SetPosition(ByVal pos As Integer)
        Function GetConsiderationRange() As Integer
        Sub SetConsiderationRange(ByVal range As Integer)
        Sub Check(ByVal text As String)
        ReadOnly Property CurrentBadWord() As BadWord
        Function FindSuggestions() As ArrayList
        ''' <summary>
        ''' In RapidSpellChecker the replacement changes the checked text itself, and scanning
        ''' resumes after the new word.
        ''' </summary>
        Sub ChangeBadWord(ByVal newWord As String)
        Sub IgnoreAll(ByVal word As String)
        Function AddWord(ByVal word As String) As Boolean
        Sub SetUserDictionary(ByVal userDictionary As String)
        Sub SetUserDictionary(ByVal userDictionary As UserDictionary)
        ReadOnly Property userDictionary() As UserDictionary
        Property AllowMixedCase() As Boolean
        Property AllowAnyCase() As Boolean
        ''' <summary>
        ''' The boundary object that Check uses when V2Parser is on.
        ''' </summary>
        Property TextBoundary() As RapidSpell.FrameWorkSpecific.AdvancedTextBoundary
        Property LookIntoHyphenatedText() As Boolean
        Property CheckCompoundWords() As Boolean
        Property WarnDuplicates() As Boolean
        Property SuggestSplitWords() As Boolean
        ''' <summary>
        ''' RapidSpellChecker takes PHONETIC_SUGGESTIONS or HASHING_SUGGESTIONS.
        ''' </summary>
        Sub SetSuggestionsMethod(ByVal method As Integer)
        Property IgnoreURLsAndEmailAddresses() As Boolean
        Property V2Parser() As Boolean
        Property DictFilePath() As String
        Property LanguageParser() As LanguageType
        Property IgnoreXML() As Boolean
        Sub SetDictFileStream(ByVal dictFileStream As Stream)
        Sub SetIncludeUserDictionaryInSuggestions(ByVal includeUserDictionaryInSuggestions As Boolean)
        Function GetIncludeUserDictionaryInSuggestions() As Boolean
        Sub SetIgnoreCapitalizedWords(ByVal ignore As Boolean)
        Function GetIgnoreCapitalizedWords() As Boolean
        Sub SetSeparateHyphenWords(ByVal separate As Boolean)
        Property IgnoreWordsWithDigits() As Boolean
        Property FindCapitalizedSuggestions() As Boolean
    End Interface
End Namespace
