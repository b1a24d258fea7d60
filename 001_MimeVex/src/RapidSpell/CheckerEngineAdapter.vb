' An abstract base that implements ICheckerEngine with do-nothing defaults, so a derived engine
' overrides only the members it needs. Every Sub and every property setter here discards its
' argument. Every getter returns a fixed value: LookUp and IgnoreWordsWithDigits give True,
' LanguageParser gives ENGLISH, FindSuggestions gives a new empty list, and most others give
' False, 0 or Nothing. No field holds state, so call order has no effect and a value that is set
' is never read back.
#Region "Using"

Imports System
Imports System.Collections

Imports System.IO


#End Region

Namespace RapidSpell
Public MustInherit Class CheckerEngineAdapter
    Implements ICheckerEngine


#Region "Constructor"

#End Region

#Region "Instance Methods" 
#Region "Public Methods"


    ''' <summary>
    ''' Returns True for every word, so an engine that does not override this accepts all text as
    ''' correctly spelled.
    ''' </summary>
    Overridable Function LookUp(ByVal word As String) As Boolean Implements ICheckerEngine.LookUp
        Return True
    End Function
    ''' <summary>
    ''' Nothing means no bad word is reported. Because Check also does nothing, the default engine
    ''' never finds an error.
    ''' </summary>
    Overridable Function NextBadWord() As BadWord Implements ICheckerEngine.NextBadWord
        Return Nothing
    End Function

    ''' <summary>
    ''' The position is discarded and nothing is stored, so NextBadWord and CurrentBadWord do not
    ''' depend on it.
    ''' </summary>
    Overridable Sub SetPosition(ByVal pos As Integer) Implements ICheckerEngine.SetPosition

    End Sub

    ''' <summary>
    ''' Always 0. SetConsiderationRange below ignores its argument, so setting 5 and reading back
    ''' still gives 0.
    ''' </summary>
    Overridable Function GetConsiderationRange() As Integer Implements ICheckerEngine.GetConsiderationRange
        Return 0
    End Function
    Overridable Sub SetConsiderationRange(ByVal range As Integer) Implements ICheckerEngine.SetConsiderationRange

    End Sub

    ''' <summary>
    ''' The text is not scanned, so a Check followed by NextBadWord still yields Nothing.
    ''' </summary>
    Overridable Sub Check(ByVal text As String) Implements ICheckerEngine.Check

    End Sub
    Overridable ReadOnly Property CurrentBadWord() As BadWord Implements ICheckerEngine.CurrentBadWord
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns a new empty list rather than Nothing, so callers can read Count or loop over it
    ''' without a null check. Each call creates a separate list, so changes to one list do not carry
    ''' into later calls.
    ''' </summary>
    Overridable Function FindSuggestions() As ArrayList Implements ICheckerEngine.FindSuggestions
        Return New ArrayList
    End Function ' FindSuggestions

    ''' <summary>
    ''' The replacement word is discarded, and no text or bad-word position is changed.
    ''' </summary>
    Overridable Sub ChangeBadWord(ByVal newWord As String) Implements ICheckerEngine.ChangeBadWord

    End Sub

    Overridable Sub IgnoreAll(ByVal word As String) Implements ICheckerEngine.IgnoreAll
    End Sub

    ''' <summary>
    ''' Returns False to report that the word was not added; nothing is stored.
    ''' </summary>
    Overridable Function AddWord(ByVal word As String) As Boolean Implements ICheckerEngine.AddWord
        Return False
    End Function

    ''' <summary>
    ''' The path overload and the UserDictionary overload both discard their argument, so the
    ''' userDictionary property still returns Nothing afterwards.
    ''' </summary>
    Overridable Sub SetUserDictionary(ByVal userDictionary As String) Implements ICheckerEngine.SetUserDictionary

    End Sub

    Overridable Sub SetUserDictionary(ByVal userDictionary As UserDictionary) Implements ICheckerEngine.SetUserDictionary

    End Sub

    Overridable ReadOnly Property userDictionary() As UserDictionary Implements ICheckerEngine.userDictionary
        Get
            Return Nothing
        End Get

    End Property

#End Region

#Region "Public Properties"
    Overridable Property AllowMixedCase() As Boolean Implements ICheckerEngine.AllowMixedCase
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ' User Settings
    Property AllowAnyCase() As Boolean Implements ICheckerEngine.AllowAnyCase
        Get
            ' AllowAnyCase is not Overridable, so a derived class cannot override it, and it
            ' reports False whatever is assigned.
            Return False
        End Get
        Set(ByVal value As Boolean)


        End Set
    End Property

    ''' <summary>
    ''' Also not Overridable. Each read constructs a new AdvancedTextBoundary, so two reads return
    ''' different objects and changes made to one are lost.
    ''' </summary>
    Property TextBoundary() As RapidSpell.FrameWorkSpecific.AdvancedTextBoundary Implements ICheckerEngine.TextBoundary
        Get
            Return New RapidSpell.FrameWorkSpecific.AdvancedTextBoundary
        End Get
        Set(ByVal value As RapidSpell.FrameWorkSpecific.AdvancedTextBoundary)

        End Set
    End Property

    Overridable Property LookIntoHyphenatedText() As Boolean Implements ICheckerEngine.LookIntoHyphenatedText
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Overridable Property CheckCompoundWords() As Boolean Implements ICheckerEngine.CheckCompoundWords
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Overridable Property WarnDuplicates() As Boolean Implements ICheckerEngine.WarnDuplicates
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Overridable Property SuggestSplitWords() As Boolean Implements ICheckerEngine.SuggestSplitWords
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    ''' <summary>
    ''' The method number is ignored, and no suggestion strategy is recorded.
    ''' </summary>
    Overridable Sub SetSuggestionsMethod(ByVal method As Integer) Implements ICheckerEngine.SetSuggestionsMethod

    End Sub

    Overridable Property IgnoreURLsAndEmailAddresses() As Boolean Implements ICheckerEngine.IgnoreURLsAndEmailAddresses
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Overridable Property V2Parser() As Boolean Implements ICheckerEngine.V2Parser
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    Overridable Property DictFilePath() As String Implements ICheckerEngine.DictFilePath
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property


    Overridable Property LanguageParser() As LanguageType Implements ICheckerEngine.LanguageParser
        Get

            ' Always ENGLISH, whatever value is assigned.
            Return LanguageType.ENGLISH
        End Get
        Set(ByVal value As LanguageType)

        End Set
    End Property

    Overridable Property IgnoreXML() As Boolean Implements ICheckerEngine.IgnoreXML
        Get

            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
#End Region
#End Region


    ''' <summary>
    ''' The stream is neither read nor closed here, so the caller keeps ownership of it and must
    ''' dispose it.
    ''' </summary>
    Public Overridable Sub SetDictFileStream(ByVal dictFileStream As Stream) Implements ICheckerEngine.SetDictFileStream

    End Sub


    Public Overridable Sub SetIncludeUserDictionaryInSuggestions(ByVal includeUserDictionaryInSuggestions As Boolean) Implements ICheckerEngine.SetIncludeUserDictionaryInSuggestions

    End Sub


    Public Overridable Function GetIncludeUserDictionaryInSuggestions() As Boolean Implements ICheckerEngine.GetIncludeUserDictionaryInSuggestions
        Return False

    End Function


    Public Overridable Sub SetIgnoreCapitalizedWords(ByVal ignore As Boolean) Implements ICheckerEngine.SetIgnoreCapitalizedWords

    End Sub


    Public Overridable Function GetIgnoreCapitalizedWords() As Boolean Implements ICheckerEngine.GetIgnoreCapitalizedWords
        Return False
    End Function

    Public Overridable Sub SetSeparateHyphenWords(ByVal separate As Boolean) Implements ICheckerEngine.SetSeparateHyphenWords

    End Sub

    Public Overridable Property IgnoreWordsWithDigits() As Boolean Implements ICheckerEngine.IgnoreWordsWithDigits
        Get

            ' IgnoreWordsWithDigits is the only Boolean property in this class that defaults to
            ' True.
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Not Overridable, so derived engines inherit this fixed False.
    ''' </summary>
    Public Property FindCapitalizedSuggestions() As Boolean Implements ICheckerEngine.FindCapitalizedSuggestions
        Get

            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
End Namespace
