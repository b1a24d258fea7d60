Imports System.IO
Imports System.Text
Imports MimeVex.RapidSpell.FrameWorkSpecific

Namespace RapidSpell
    ''' <summary>
    ''' The spell checking engine the controls construct. The main word list is the LanguageParser
    ''' entry of the RapidSpellMDict resources, or the file DictFilePath, or the stream given to
    ''' SetDictFileStream (one word a line, UTF-8); lookup and HASHING suggestions go to a Hunspell
    ''' word list built from it.
    ''' </summary>
    Public Class RapidSpellChecker
        Implements ICheckerEngine

        ''' <summary>
        ''' Finds misspelled words in a text one at a time and offers replacements. Check stores the
        ''' text, prepares a word boundary and loads the main word list. NextBadWord advances
        ''' position past markup, URLs and non-word characters, and sends each token through
        ''' CheckToken, which uses Skipped and LookUp. LookUp tries case variants through Found,
        ''' which consults the ignore set, the user dictionary and then the Hunspell list.
        ''' FindSuggestions works on CurrentBadWord, using either Hunspell's suggestions or a
        ''' sound-key table built on first use. The main list is cached per instance under a source
        ''' key, and shared between instances under a lock when ShareDictionary is set.
        ''' </summary>
        Public Shared PHONETIC_SUGGESTIONS As Integer = 1
        ''' <summary>
        ''' SetSuggestionsMethod compares only against PHONETIC_SUGGESTIONS. Any other value, this
        ''' one included, selects Hunspell suggestions.
        ''' </summary>
        Public Shared HASHING_SUGGESTIONS As Integer = 2

        ''' <summary>
        ''' Cache shared by every instance with ShareDictionary set. MainDictionary sets sharedKey
        ''' and sharedDict under sharedLock, and sharedPhonetic is filled later by PhoneticTable.
        ''' </summary>
        Private Shared sharedKey As String
        Private Shared sharedDict As WeCantSpell.Hunspell.WordList
        Private Shared sharedPhonetic As Dictionary(Of String, List(Of String))
        Private Shared ReadOnly sharedLock As New Object

        Private licenseKey As String
        Private _shareDictionary As Boolean = False
        ''' <summary>
        ''' Source key that dict was built from. MainDictionary compares it with CurrentDictKey to
        ''' decide whether a rebuild is needed.
        ''' </summary>
        Private dictKey As String
        Private dict As WeCantSpell.Hunspell.WordList
        ''' <summary>
        ''' Sound-key table for phonetic suggestions. It is cleared whenever dict is replaced,
        ''' because it is derived from the same word list.
        ''' </summary>
        Private phonetic As Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Words read by SetDictFileStream. When set, they take priority over DictFilePath and the
        ''' language resource.
        ''' </summary>
        Private dictStreamWords As List(Of String)

        Private _text As String = ""
        ''' <summary>
        ''' Scan cursor into _text. NextBadWord starts from it, and ChangeBadWord and SetPosition
        ''' move it.
        ''' </summary>
        Private position As Integer = 0
        ''' <summary>
        ''' Previous token and its end offset, used to detect a word repeated with only whitespace
        ''' between.
        ''' </summary>
        Private lastWord As String = Nothing
        Private lastWordEnd As Integer = -1
        Private _currentBadWord As BadWord = Nothing
        ''' <summary>
        ''' Words accepted by IgnoreAll, matched exactly and with case.
        ''' </summary>
        Private ignored As New HashSet(Of String)(StringComparer.Ordinal)
        Private _userDictionary As UserDictionary = Nothing
        ''' <summary>
        ''' Reused by every Check while V2Parser is on, so the TextBoundary getter returns the
        ''' instance in use.
        ''' </summary>
        Private _textBoundary As New AdvancedTextBoundary
        ''' <summary>
        ''' The boundary, possibly wrapped, built by the last Check. Nothing before the first Check,
        ''' which makes NextBadWord return Nothing.
        ''' </summary>
        Private boundary As SimpleTextBoundary

        Private _allowMixedCase As Boolean = False
        Private _allowAnyCase As Boolean = False
        Private _lookIntoHyphenatedText As Boolean = True
        Private _checkCompoundWords As Boolean = False
        Private _warnDuplicates As Boolean = True
        Private _suggestSplitWords As Boolean = True
        Private suggestionsMethod As Integer = HASHING_SUGGESTIONS
        Private _ignoreURLsAndEmailAddresses As Boolean = True
        Private _v2Parser As Boolean = True
        Private _dictFilePath As String = Nothing
        Private _languageParser As LanguageType = LanguageType.ENGLISH
        Private _ignoreXML As Boolean = False
        Private includeUserDictionaryInSuggestions As Boolean = False
        Private ignoreCapitalizedWords As Boolean = False
        Private separateHyphenWords As Boolean = False
        Private _ignoreWordsWithDigits As Boolean = True
        Private _findCapitalizedSuggestions As Boolean = False
        Private considerationRange As Integer = 80

        Public Sub New(ByVal licenseKey As String)
            Me.licenseKey = licenseKey
        End Sub

        ''' <summary>
        ''' Decodes HTML entities such as &amp;nbsp; &amp;gt; &amp;lt; &amp;amp;.
        ''' </summary>
        Public Shared Function convertHtmlEntities(ByVal text As String) As String
            ' Nothing passes through; any other text goes to HttpUtility.HtmlDecode.
            If text Is Nothing Then Return Nothing
            Return System.Web.HttpUtility.HtmlDecode(text)
        End Function

        ''' <summary>
        ''' True keeps one main word list for all instances.
        ''' </summary>
        Public Property ShareDictionary() As Boolean
            Get
                Return _shareDictionary
            End Get
            Set(ByVal value As Boolean)
                _shareDictionary = value
            End Set
        End Property

#Region "Main word list"
        ''' <summary>
        ''' Picks the word source in priority order: stream words, then the file at DictFilePath
        ''' read as UTF-8, then the resource entry named after LanguageParser, such as "ENGLISH".
        ''' </summary>
        Private Function ReadMainWords() As IEnumerable(Of String)
            If dictStreamWords IsNot Nothing Then Return dictStreamWords
            If _dictFilePath IsNot Nothing AndAlso _dictFilePath <> "" Then
                Return File.ReadAllLines(_dictFilePath, Encoding.UTF8)
            End If
            Dim data As Byte() = WordList.ReadAll(_languageParser.ToString())
            ' WordList.ReadAll gives Nothing when the language has no entry, and that is turned
            ' into an error naming the language.
            If data Is Nothing Then
                Throw New ApplicationException("No dictionary for language " & _languageParser.ToString() & ".")
            End If
            Return SplitLines(Encoding.UTF8.GetString(data))
        End Function

        ''' <summary>
        ''' Splits on both CR and LF, so CRLF endings leave no empty entries, and trims each line.
        ''' For example "cat\r\n  dog \r\n \r\n" gives cat and dog; the blank-only line is dropped
        ''' after the trim.
        ''' </summary>
        Private Shared Function SplitLines(ByVal s As String) As List(Of String)
            Dim words As New List(Of String)
            For Each line As String In s.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                Dim w As String = line.Trim()
                If w <> "" Then words.Add(w)
            Next
            Return words
        End Function

        ''' <summary>
        ''' Nothing for stream words, since a stream can't be recognised again. Otherwise the
        ''' "file:" and "res:" prefixes keep a path from matching a language name.
        ''' </summary>
        Private Function CurrentDictKey() As String
            If dictStreamWords IsNot Nothing Then Return Nothing
            If _dictFilePath IsNot Nothing AndAlso _dictFilePath <> "" Then Return "file:" & _dictFilePath
            Return "res:" & _languageParser.ToString()
        End Function

        ''' <summary>
        ''' Returns the cached list while its source key still matches. Stream words (key Nothing)
        ''' reuse dict until SetDictFileStream clears it. Otherwise it rebuilds: under sharing, the
        ''' shared list is rebuilt only when another source was loaded last, and the old
        ''' sharedPhonetic is dropped with it. Stream lists are always built per instance. Every
        ''' rebuild or reassignment also clears this instance's phonetic table.
        ''' </summary>
        Private Function MainDictionary() As WeCantSpell.Hunspell.WordList
            Dim key As String = CurrentDictKey()
            If dict IsNot Nothing AndAlso (key Is Nothing OrElse key = dictKey) Then Return dict
            If _shareDictionary AndAlso key IsNot Nothing Then
                SyncLock sharedLock
                    If sharedDict Is Nothing OrElse sharedKey <> key Then
                        sharedDict = WeCantSpell.Hunspell.WordList.CreateFromWords(ReadMainWords())
                        sharedPhonetic = Nothing
                        sharedKey = key
                    End If
                    dict = sharedDict
                End SyncLock
            Else
                dict = WeCantSpell.Hunspell.WordList.CreateFromWords(ReadMainWords())
            End If
            phonetic = Nothing
            dictKey = key
            Return dict
        End Function

        Public Sub SetDictFileStream(ByVal dictFileStream As Stream) Implements ICheckerEngine.SetDictFileStream
            ' Reads the whole stream as UTF-8 at once. Disposing the reader also closes the
            ' stream, so the caller can't reuse it.
            Using r As New StreamReader(dictFileStream, Encoding.UTF8)
                dictStreamWords = SplitLines(r.ReadToEnd())
            End Using
            ' Forces the next MainDictionary to build from the new words, even though their key is
            ' Nothing like the previous stream's.
            dict = Nothing
        End Sub
#End Region

#Region "Checking"
        ''' <summary>
        ''' Starts a fresh scan over text: it resets the cursor, the duplicate tracking and the
        ''' current bad word. With V2Parser the shared AdvancedTextBoundary is reused; otherwise a
        ''' SimpleTextBoundary is made. With IgnoreURLsAndEmailAddresses the boundary is wrapped in
        ''' a CustomWordIterator. SetText is called last, on the boundary actually stored.
        ''' </summary>
        Public Sub Check(ByVal text As String) Implements ICheckerEngine.Check
            If text Is Nothing Then text = ""
            _text = text
            position = 0
            lastWord = Nothing
            lastWordEnd = -1
            _currentBadWord = Nothing
            Dim b As SimpleTextBoundary
            If _v2Parser Then
                b = _textBoundary
            Else
                b = New SimpleTextBoundary
            End If
            If _ignoreURLsAndEmailAddresses Then b = New CustomWordIterator(b, True)
            b.SetText(text)
            boundary = b
            ' Loads the word list here, so a missing dictionary or unreadable file is reported by
            ' Check rather than by the first lookup.
            MainDictionary()
        End Sub

        ''' <summary>
        ''' Scans forward from position and returns the first bad word, leaving position after it.
        ''' It returns Nothing at the end of the text or before any Check. Non-word characters
        ''' advance the cursor by one. Tokens end at the boundary's next break after their first
        ''' character.
        ''' </summary>
        Public Function NextBadWord() As BadWord Implements ICheckerEngine.NextBadWord
            If boundary Is Nothing Then Return Nothing
            While position < _text.Length
                Dim start As Integer = position
                Dim c As Char = _text.Chars(start)
                If _ignoreXML AndAlso c = "<"c Then
                    Dim close As Integer = _text.IndexOf(">"c, start)
                    ' An unclosed '<' skips the rest of the text.
                    position = If(close < 0, _text.Length, close + 1)
                    Continue While
                End If
                If _ignoreXML AndAlso c = "&"c Then
                    Dim semi As Integer = _text.IndexOf(";"c, start)
                    ' An entity is skipped only when ';' comes 2 to 10 characters after '&' with
                    ' no space in between. "&nbsp;" skips 6 characters, while "& so;" isn't an
                    ' entity and the '&' is passed over as one character.
                    If semi > start + 1 AndAlso semi - start <= 10 AndAlso _text.IndexOf(" "c, start, semi - start) < 0 Then
                        position = semi + 1
                        Continue While
                    End If
                End If
                If Not Char.IsLetterOrDigit(c) Then
                    position = start + 1
                    Continue While
                End If
                Dim [end] As Integer = boundary.Following(start)
                ' Guarantees progress of at least one character, even when the boundary reports no
                ' break after start.
                If [end] <= start Then [end] = start + 1
                position = [end]
                If _ignoreURLsAndEmailAddresses Then
                    Dim runStop As Integer = RunEnd(start)
                    Dim run As String = _text.Substring(start, runStop - start).ToLower()
                    If run.IndexOf("://") > 0 OrElse run.StartsWith("www.") Then
                        position = runStop
                        Continue While
                    End If
                    ' A token containing '@' is passed over; position is already at its end.
                    If _text.Substring(start, [end] - start).IndexOf("@"c) > -1 Then Continue While
                End If
                Dim bad As BadWord = CheckToken(start, [end])
                If bad IsNot Nothing Then
                    _currentBadWord = bad
                    ' A bad hyphen part ends inside its token. Scanning resumes just after the
                    ' part, and the remaining parts form the next token.
                    position = bad.EndPosition
                    Return bad
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Index of the first whitespace at or after start, or the text length when there is none.
        ''' </summary>
        Private Function RunEnd(ByVal start As Integer) As Integer
            Dim i As Integer = start
            While i < _text.Length AndAlso Not Char.IsWhiteSpace(_text.Chars(i))
                i += 1
            End While
            Return i
        End Function

        ''' <summary>
        ''' The bad word within the token start..end, or Nothing.
        ''' </summary>
        Private Function CheckToken(ByVal start As Integer, ByVal [end] As Integer) As BadWord
            ' The duplicate test runs before Skipped, so a repeated number or capitalized word is
            ' still reported. It compares case-insensitively and needs only whitespace between the
            ' tokens: "the The" flags the second word, but "the, the" doesn't, because the comma
            ' is left between them.
            Dim word As String = _text.Substring(start, [end] - start)
            If _warnDuplicates Then
                Dim previous As String = lastWord
                Dim previousEnd As Integer = lastWordEnd
                lastWord = word
                lastWordEnd = [end]
                If previous IsNot Nothing AndAlso previousEnd < start AndAlso String.Compare(previous, word, True) = 0 _
                   AndAlso _text.Substring(previousEnd, start - previousEnd).Trim() = "" Then
                    Return New BadWord(word, start, [end], BadWord.REASON_DUPLICATE)
                End If
            End If
            If Skipped(word) Then Return Nothing
            If word.IndexOf("-"c) > -1 Then
                Dim parts As String() = word.Split("-"c)
                ' Each part is checked alone, and the first bad part is returned with its own
                ' offsets. For "good-baad" starting at 10, "baad" is reported at 15..19. Adding 1
                ' to offset steps over the hyphen, and empty parts from "--" still advance it.
                If separateHyphenWords Then
                    Dim offset As Integer = start
                    For Each part As String In parts
                        If part <> "" AndAlso Not Skipped(part) AndAlso Not LookUp(part) Then
                            Return New BadWord(part, offset, offset + part.Length)
                        End If
                        offset += part.Length + 1
                    Next
                    Return Nothing
                End If
                ' The whole hyphenated word is tried first. With LookIntoHyphenatedText it is also
                ' accepted when every part that isn't empty or skipped is found. Otherwise the
                ' whole token is reported.
                If LookUp(word) Then Return Nothing
                If _lookIntoHyphenatedText Then
                    Dim allGood As Boolean = True
                    For Each part As String In parts
                        If part <> "" AndAlso Not Skipped(part) AndAlso Not LookUp(part) Then allGood = False
                    Next
                    If allGood Then Return Nothing
                End If
                Return New BadWord(word, start, [end])
            End If
            If LookUp(word) Then Return Nothing
            Return New BadWord(word, start, [end])
        End Function

        ''' <summary>
        ''' Words not checked at all: no letter, digits when IgnoreWordsWithDigits, a capital when
        ''' IgnoreCapitalizedWords.
        ''' </summary>
        Private Function Skipped(ByVal word As String) As Boolean
            ' Any digit or any capital anywhere decides at once, so "abc1" is skipped with
            ' IgnoreWordsWithDigits, and "iPhone" is skipped with IgnoreCapitalizedWords. A word
            ' without letters, such as "42", is always skipped.
            Dim hasLetter As Boolean = False
            For Each ch As Char In word
                If Char.IsLetter(ch) Then hasLetter = True
                If _ignoreWordsWithDigits AndAlso Char.IsDigit(ch) Then Return True
                If ignoreCapitalizedWords AndAlso Char.IsUpper(ch) Then Return True
            Next
            Return Not hasLetter
        End Function

        ''' <summary>
        ''' Empty words pass. The right single quote is replaced by an apostrophe before any lookup.
        ''' AllowAnyCase also tries the lowercase and capitalized forms, so "HELLO" can match
        ''' "hello" or "Hello". AllowMixedCase retries lowercase only for words that are neither all
        ''' lower nor all upper: "hELLo" is retried, "HELLO" isn't. Compound splitting is the last
        ''' resort.
        ''' </summary>
        Public Function LookUp(ByVal word As String) As Boolean Implements ICheckerEngine.LookUp
            If word Is Nothing OrElse word = "" Then Return True
            word = word.Replace(ChrW(&H2019), "'"c)
            If Found(word) Then Return True
            Dim lower As String = word.ToLower()
            If _allowAnyCase Then
                If Found(lower) Then Return True
                If Found(Char.ToUpper(lower.Chars(0)) & lower.Substring(1)) Then Return True
            ElseIf _allowMixedCase AndAlso lower <> word AndAlso word.ToUpper() <> word Then
                If Found(lower) Then Return True
            End If
            If _checkCompoundWords AndAlso IsCompound(word) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Checks the ignore set, then the user dictionary, then the main list. Going through
        ''' MainDictionary means a changed dictionary source is picked up on the next lookup.
        ''' </summary>
        Private Function Found(ByVal word As String) As Boolean
            If ignored.Contains(word) Then Return True
            If _userDictionary IsNot Nothing AndAlso _userDictionary.Contains(word) Then Return True
            Return MainDictionary().Check(word)
        End Function

        ''' <summary>
        ''' Tries every split that leaves at least 2 characters on each side, and recurses into the
        ''' right part. "sunlight" is accepted when "sun" and "light" are found. Words under 4
        ''' characters never split.
        ''' </summary>
        Private Function IsCompound(ByVal word As String) As Boolean
            For i As Integer = 2 To word.Length - 2
                If Found(word.Substring(0, i)) AndAlso (Found(word.Substring(i)) OrElse IsCompound(word.Substring(i))) Then Return True
            Next
            Return False
        End Function

        Public Sub SetPosition(ByVal pos As Integer) Implements ICheckerEngine.SetPosition
            ' A position at or past the end makes the next NextBadWord return Nothing.
            position = pos
        End Sub

        Public ReadOnly Property CurrentBadWord() As BadWord Implements ICheckerEngine.CurrentBadWord
            Get
                Return _currentBadWord
            End Get
        End Property

        ''' <summary>
        ''' Replaces the current bad word in the text; checking goes on after the new word.
        ''' </summary>
        Public Sub ChangeBadWord(ByVal newWord As String) Implements ICheckerEngine.ChangeBadWord
            If _currentBadWord Is Nothing Then Throw New NoCurrentBadWordException("There is no current bad word.")
            Dim s As Integer = _currentBadWord.StartPosition
            _text = _text.Substring(0, s) & newWord & _text.Substring(_currentBadWord.EndPosition)
            boundary.SetText(_text)
            _currentBadWord.Word = newWord
            _currentBadWord.EndPosition = s + newWord.Length
            position = _currentBadWord.EndPosition
        End Sub

        Public Sub IgnoreAll(ByVal word As String) Implements ICheckerEngine.IgnoreAll
            ' Exact, case-sensitive entries. The case variants that LookUp tries also pass through
            ' the set, so with AllowAnyCase an ignored "teh" also covers "TEH".
            If word IsNot Nothing AndAlso word <> "" Then ignored.Add(word)
        End Sub
#End Region

#Region "Suggestions"
        ''' <summary>
        ''' Gathers candidates by the chosen method and drops duplicates. Candidates containing a
        ''' space are also dropped unless SuggestSplitWords is set. With the user-dictionary option,
        ''' the user's words within an edit distance of max(1, length\3) go in front, nearest first.
        ''' For "recieve" (limit 2), "receive" has distance 1 and leads the list.
        ''' </summary>
        Public Function FindSuggestions() As ArrayList Implements ICheckerEngine.FindSuggestions
            If _currentBadWord Is Nothing Then Throw New NoCurrentBadWordException("There is no current bad word.")
            Dim word As String = _currentBadWord.Word
            Dim result As New ArrayList
            Dim found As IEnumerable(Of String)
            If suggestionsMethod = PHONETIC_SUGGESTIONS Then
                found = PhoneticSuggestions(word)
            Else
                found = MainDictionary().Suggest(word)
            End If
            For Each s As String In found
                If (_suggestSplitWords OrElse s.IndexOf(" "c) < 0) AndAlso Not result.Contains(s) Then result.Add(s)
            Next
            If includeUserDictionaryInSuggestions AndAlso _userDictionary IsNot Nothing Then
                Dim ranked As New List(Of Suggestion)
                For Each w As String In _userDictionary.Words
                    Dim d As Integer = EditDistance(word.ToLower(), w.ToLower())
                    If d <= Math.Max(1, word.Length \ 3) AndAlso Not result.Contains(w) Then ranked.Add(New Suggestion(w, d))
                Next
                ranked.Sort(Function(a, b) a.Score.CompareTo(b.Score))
                For i As Integer = 0 To ranked.Count - 1
                    ' Math.Min keeps the insert index within the list, so the user words land at
                    ' positions 0, 1, 2 and so on, even when the list started shorter.
                    result.Insert(Math.Min(i, result.Count), ranked(i).Word)
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Listed words with the bad word's sound key, nearest (by edit distance) first.
        ''' </summary>
        Private Function PhoneticSuggestions(ByVal word As String) As List(Of String)
            ' Only words with exactly the bad word's sound key are candidates. They are ordered by
            ' edit distance, ties broken by ordinal comparison, and the first 10 are kept.
            Dim table As Dictionary(Of String, List(Of String)) = PhoneticTable()
            Dim candidates As List(Of String) = Nothing
            Dim ranked As New List(Of Suggestion)
            If table.TryGetValue(SoundKey(word), candidates) Then
                For Each w As String In candidates
                    ranked.Add(New Suggestion(w, EditDistance(word.ToLower(), w.ToLower())))
                Next
            End If
            ranked.Sort(Function(a, b) If(a.Score = b.Score, String.CompareOrdinal(a.Word, b.Word), a.Score.CompareTo(b.Score)))
            Dim result As New List(Of String)
            For i As Integer = 0 To Math.Min(ranked.Count, 10) - 1
                result.Add(ranked(i).Word)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Built on first use by reading every main word again from its source and grouping the
        ''' words by SoundKey. The table is cached per instance. It is taken from, or published to,
        ''' sharedPhonetic when sharing is on and dictKey equals sharedKey.
        ''' </summary>
        Private Function PhoneticTable() As Dictionary(Of String, List(Of String))
            If phonetic IsNot Nothing Then Return phonetic
            If _shareDictionary AndAlso sharedPhonetic IsNot Nothing AndAlso dictKey = sharedKey Then
                phonetic = sharedPhonetic
                Return phonetic
            End If
            Dim table As New Dictionary(Of String, List(Of String))
            For Each w As String In ReadMainWords()
                Dim key As String = SoundKey(w)
                Dim list As List(Of String) = Nothing
                If Not table.TryGetValue(key, list) Then
                    list = New List(Of String)
                    table(key) = list
                End If
                list.Add(w)
            Next
            phonetic = table
            If _shareDictionary AndAlso dictKey = sharedKey Then sharedPhonetic = table
            Return table
        End Function

        ''' <summary>
        ''' Soundex-style key: the first letter, then the digit codes of the following consonants,
        ''' repeats dropped, padded to four.
        ''' </summary>
        Private Shared Function SoundKey(ByVal word As String) As String
            ' Each letter's code is looked up by its offset from 'a'. Characters outside a to z,
            ' such as accents, digits and apostrophes, are skipped. The first letter is kept as a
            ' capital, and its code still blocks an identical next code. A code of '0' is never
            ' appended but resets the repeat check. 'h' and 'w' leave it unchanged, so equal codes
            ' separated by them count as repeats. A word without a to z letters gives "0000".
            Const codes As String = "01230120022455012623010202"
            Dim key As New StringBuilder
            Dim last As Char = "0"c
            For Each ch As Char In word.ToLower()
                If ch < "a"c OrElse ch > "z"c Then Continue For
                Dim code As Char = codes.Chars(AscW(ch) - AscW("a"c))
                If key.Length = 0 Then
                    key.Append(Char.ToUpper(ch))
                ElseIf code <> "0"c AndAlso code <> last Then
                    key.Append(code)
                End If
                If ch <> "h"c AndAlso ch <> "w"c Then last = code
                If key.Length = 4 Then Exit For
            Next
            Return key.ToString().PadRight(4, "0"c)
        End Function

        ''' <summary>
        ''' Edits (insert, delete, change, swap of neighbours) that turn a into b.
        ''' </summary>
        Private Shared Function EditDistance(ByVal a As String, ByVal b As String) As Integer
            ' Dynamic-programming table with bounds 0 to a.Length and 0 to b.Length. Row and
            ' column 0 hold the cost of deleting or inserting everything, so "abc" to "" costs 3.
            ' The extra step counts swapping two neighbours as one edit, so "teh" to "the" costs 1
            ' instead of 2.
            Dim d(a.Length, b.Length) As Integer
            For i As Integer = 0 To a.Length
                d(i, 0) = i
            Next
            For j As Integer = 0 To b.Length
                d(0, j) = j
            Next
            For i As Integer = 1 To a.Length
                For j As Integer = 1 To b.Length
                    Dim cost As Integer = If(a.Chars(i - 1) = b.Chars(j - 1), 0, 1)
                    d(i, j) = Math.Min(Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1), d(i - 1, j - 1) + cost)
                    If i > 1 AndAlso j > 1 AndAlso a.Chars(i - 1) = b.Chars(j - 2) AndAlso a.Chars(i - 2) = b.Chars(j - 1) Then
                        d(i, j) = Math.Min(d(i, j), d(i - 2, j - 2) + 1)
                    End If
                Next
            Next
            Return d(a.Length, b.Length)
        End Function

        Public Sub SetSuggestionsMethod(ByVal method As Integer) Implements ICheckerEngine.SetSuggestionsMethod
            ' 1 selects the sound-key table; any other value selects Hunspell suggestions.
            suggestionsMethod = method
        End Sub

        Public Function GetConsiderationRange() As Integer Implements ICheckerEngine.GetConsiderationRange
            Return considerationRange
        End Function

        Public Sub SetConsiderationRange(ByVal range As Integer) Implements ICheckerEngine.SetConsiderationRange
            considerationRange = range
        End Sub

        Public Sub SetIncludeUserDictionaryInSuggestions(ByVal includeUserDictionaryInSuggestions As Boolean) Implements ICheckerEngine.SetIncludeUserDictionaryInSuggestions
            Me.includeUserDictionaryInSuggestions = includeUserDictionaryInSuggestions
        End Sub

        Public Function GetIncludeUserDictionaryInSuggestions() As Boolean Implements ICheckerEngine.GetIncludeUserDictionaryInSuggestions
            Return includeUserDictionaryInSuggestions
        End Function
#End Region

#Region "User dictionary"
        Public Function AddWord(ByVal word As String) As Boolean Implements ICheckerEngine.AddWord
            ' Returns False without a user dictionary. Otherwise the word goes into it, and Found
            ' accepts it from then on.
            If _userDictionary Is Nothing Then Return False
            _userDictionary.Add(word)
            Return True
        End Function

        Public Sub SetUserDictionary(ByVal userDictionary As String) Implements ICheckerEngine.SetUserDictionary
            _userDictionary = New UserDictionary(userDictionary)
        End Sub

        Public Sub SetUserDictionary(ByVal userDictionary As UserDictionary) Implements ICheckerEngine.SetUserDictionary
            _userDictionary = userDictionary
        End Sub

        Public ReadOnly Property userDictionary() As UserDictionary Implements ICheckerEngine.userDictionary
            Get
                Return _userDictionary
            End Get
        End Property
#End Region

#Region "Options"
        Public Property AllowMixedCase() As Boolean Implements ICheckerEngine.AllowMixedCase
            Get
                Return _allowMixedCase
            End Get
            Set(ByVal value As Boolean)
                _allowMixedCase = value
            End Set
        End Property

        Public Property AllowAnyCase() As Boolean Implements ICheckerEngine.AllowAnyCase
            Get
                Return _allowAnyCase
            End Get
            Set(ByVal value As Boolean)
                _allowAnyCase = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing it affects the next Check, and only when V2Parser is on.
        ''' </summary>
        Public Property TextBoundary() As AdvancedTextBoundary Implements ICheckerEngine.TextBoundary
            Get
                Return _textBoundary
            End Get
            Set(ByVal value As AdvancedTextBoundary)
                _textBoundary = value
            End Set
        End Property

        Public Property LookIntoHyphenatedText() As Boolean Implements ICheckerEngine.LookIntoHyphenatedText
            Get
                Return _lookIntoHyphenatedText
            End Get
            Set(ByVal value As Boolean)
                _lookIntoHyphenatedText = value
            End Set
        End Property

        Public Property CheckCompoundWords() As Boolean Implements ICheckerEngine.CheckCompoundWords
            Get
                Return _checkCompoundWords
            End Get
            Set(ByVal value As Boolean)
                _checkCompoundWords = value
            End Set
        End Property

        Public Property WarnDuplicates() As Boolean Implements ICheckerEngine.WarnDuplicates
            Get
                Return _warnDuplicates
            End Get
            Set(ByVal value As Boolean)
                _warnDuplicates = value
            End Set
        End Property

        Public Property SuggestSplitWords() As Boolean Implements ICheckerEngine.SuggestSplitWords
            Get
                Return _suggestSplitWords
            End Get
            Set(ByVal value As Boolean)
                _suggestSplitWords = value
            End Set
        End Property

        Public Property IgnoreURLsAndEmailAddresses() As Boolean Implements ICheckerEngine.IgnoreURLsAndEmailAddresses
            Get
                Return _ignoreURLsAndEmailAddresses
            End Get
            Set(ByVal value As Boolean)
                _ignoreURLsAndEmailAddresses = value
            End Set
        End Property

        ''' <summary>
        ''' Read only by Check, so a change applies from the next Check.
        ''' </summary>
        Public Property V2Parser() As Boolean Implements ICheckerEngine.V2Parser
            Get
                Return _v2Parser
            End Get
            Set(ByVal value As Boolean)
                _v2Parser = value
            End Set
        End Property

        Public Property DictFilePath() As String Implements ICheckerEngine.DictFilePath
            Get
                Return _dictFilePath
            End Get
            Set(ByVal value As String)
                ' Clearing the stream words lets the path, or the resource when the path is empty,
                ' become the source. The changed key makes the next MainDictionary rebuild.
                _dictFilePath = value
                dictStreamWords = Nothing
            End Set
        End Property

        Public Property LanguageParser() As LanguageType Implements ICheckerEngine.LanguageParser
            Get
                Return _languageParser
            End Get
            Set(ByVal value As LanguageType)
                ' Changes the resource key, so the next lookup rebuilds the list when no file or
                ' stream is in use.
                _languageParser = value
            End Set
        End Property

        Public Property IgnoreXML() As Boolean Implements ICheckerEngine.IgnoreXML
            Get
                Return _ignoreXML
            End Get
            Set(ByVal value As Boolean)
                _ignoreXML = value
            End Set
        End Property

        Public Sub SetIgnoreCapitalizedWords(ByVal ignore As Boolean) Implements ICheckerEngine.SetIgnoreCapitalizedWords
            ' Any uppercase letter anywhere in a word makes Skipped pass over it, not only a
            ' leading capital.
            ignoreCapitalizedWords = ignore
        End Sub

        Public Function GetIgnoreCapitalizedWords() As Boolean Implements ICheckerEngine.GetIgnoreCapitalizedWords
            Return ignoreCapitalizedWords
        End Function

        Public Sub SetSeparateHyphenWords(ByVal separate As Boolean) Implements ICheckerEngine.SetSeparateHyphenWords
            ' When set, CheckToken checks and reports hyphenated words part by part.
            separateHyphenWords = separate
        End Sub

        Public Property IgnoreWordsWithDigits() As Boolean Implements ICheckerEngine.IgnoreWordsWithDigits
            Get
                Return _ignoreWordsWithDigits
            End Get
            Set(ByVal value As Boolean)
                ' When set, any digit in a word makes it unchecked, so "abc1" is never reported.
                _ignoreWordsWithDigits = value
            End Set
        End Property

        Public Property FindCapitalizedSuggestions() As Boolean Implements ICheckerEngine.FindCapitalizedSuggestions
            Get
                Return _findCapitalizedSuggestions
            End Get
            Set(ByVal value As Boolean)
                _findCapitalizedSuggestions = value
            End Set
        End Property
#End Region
    End Class
End Namespace
