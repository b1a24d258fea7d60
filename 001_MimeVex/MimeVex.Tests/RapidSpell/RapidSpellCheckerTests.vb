Imports MimeVex.RapidSpell

Namespace RapidSpell

    Public Class RapidSpellCheckerTests

        Private Shared Function NewChecker() As RapidSpellChecker
            Dim c As New RapidSpellChecker("RAPIDSPELL_LICENSE_KEY")
            c.ShareDictionary = True
            Return c
        End Function

        ''' <summary>
        ''' The engine is drained until NextBadWord returns Nothing, and each hit is written as
        ''' word@start-end. The end is exclusive: "sentense" at 5 is 8 characters long, so it shows
        ''' as 5-13.
        ''' </summary>
        Private Shared Function BadWords(ByVal c As ICheckerEngine, ByVal text As String) As List(Of String)
            Dim result As New List(Of String)
            c.Check(text)
            Dim w As BadWord = c.NextBadWord()
            While w IsNot Nothing
                result.Add(w.Word & "@" & w.StartPosition & "-" & w.EndPosition)
                w = c.NextBadWord()
            End While
            Return result
        End Function

        <Fact>
        Public Sub FindsMisspeltWordWithSuggestions()
            Dim c As RapidSpellChecker = NewChecker()
            ' "This " is five characters, so the bad word spans 5 to 13.
            c.Check("This sentense has one mistake.")
            Dim w As BadWord = c.NextBadWord()
            Assert.Equal("sentense", w.Word)
            Assert.Equal(5, w.StartPosition)
            Assert.Equal(13, w.EndPosition)
            Assert.Equal(BadWord.REASON_SPELLING, w.Reason)
            ' FindSuggestions works on the current bad word, which is set by the NextBadWord call
            ' above.
            Assert.Equal("sentence", c.FindSuggestions()(0))
            Assert.Null(c.NextBadWord())
        End Sub

        <Fact>
        Public Sub WordBoundaries()
            Dim c As RapidSpellChecker = NewChecker()
            Assert.Empty(BadWords(c, "Hello world."))
            Assert.Empty(BadWords(c, "I don't think it's John's, or the dogs'."))
            Assert.Empty(BadWords(c, "Mail me@exmple.org or see http://wwww.exmpl.com/pth and www.qqxz.org now"))
            Assert.Empty(BadWords(c, "a@"))
            Assert.Empty(BadWords(c, "Call 555-1234 about A10 and abc123."))
            c.IgnoreWordsWithDigits = False
            ' Once digit words are checked, "abc123" is reported at 4-10, just after "see ".
            Assert.Equal({"abc123@4-10"}, BadWords(c, "see abc123"))
            c.IgnoreURLsAndEmailAddresses = False
            Assert.Equal({"exmple@8-14", "org@15-18"}, BadWords(c, "Mail me@exmple.org"))
        End Sub

        <Fact>
        Public Sub PrecedingInADottedNameStopsAtTheWordOrTheAddressStart()
            ' Index 6 lies inside "example" in the first text, and Preceding returns 4, the start
            ' of that word. In the second text index 6 lies inside "smith", before an "@", and
            ' Preceding goes back to 0, the start of the whole address.
            Dim it As New FrameWorkSpecific.CustomWordIterator(New FrameWorkSpecific.SimpleTextBoundary(), True)
            it.SetText("www.example.com is down")
            Assert.Equal(4, it.Preceding(6))
            it.SetText("john.smith@example.com")
            Assert.Equal(0, it.Preceding(6))
        End Sub

        <Fact>
        Public Sub CaseHandling()
            Dim c As RapidSpellChecker = NewChecker()
            ' Capitalised, upper-case and lower-case forms of a dictionary word pass, as does
            ' "McDonald". A word known only capitalised, "Paris", fails in lower case, and so does
            ' the odd casing "HeLLo".
            Assert.Empty(BadWords(c, "World, WORLD, world McDonald Paris"))
            Assert.Equal({"paris@0-5", "HeLLo@6-11"}, BadWords(c, "paris HeLLo"))
            c.Check("paris")
            c.NextBadWord()
            ' The suggestions for lower-case "paris" include its capitalised dictionary form.
            Assert.Contains("Paris", c.FindSuggestions().ToArray())
            ' AllowMixedCase accepts "HeLLo" but still rejects "paris". AllowAnyCase then accepts
            ' both.
            c.AllowMixedCase = True
            Assert.Equal({"paris@0-5"}, BadWords(c, "paris HeLLo"))
            c.AllowAnyCase = True
            Assert.Empty(BadWords(c, "paris HeLLo"))
            c = NewChecker()
            ' A fresh checker is used so the case options set above do not carry over. "Qwertx" is
            ' skipped for its capital, and "zqwerty" at 7-14 is still reported.
            c.SetIgnoreCapitalizedWords(True)
            Assert.Equal({"zqwerty@7-14"}, BadWords(c, "Qwertx zqwerty"))
        End Sub

        <Fact>
        Public Sub DuplicatesHyphensCompoundsAndMarkup()
            Dim c As RapidSpellChecker = NewChecker()
            ' "this " takes five characters and "is " three more, so the repeated "is" starts at
            ' 8.
            c.Check("this is is fine")
            Dim w As BadWord = c.NextBadWord()
            Assert.Equal(BadWord.REASON_DUPLICATE, w.Reason)
            Assert.Equal(8, w.StartPosition)
            ' By default the parts of a hyphenated word are checked separately, but a bad part
            ' reports the whole span, here "farst-car" at 2-11.
            Assert.Empty(BadWords(c, "a fast-car"))
            Assert.Equal({"farst-car@2-11"}, BadWords(c, "a farst-car"))
            ' Without looking into the parts, "fast-car" is checked as one word and fails.
            c.LookIntoHyphenatedText = False
            Assert.Equal({"fast-car@0-8"}, BadWords(c, "fast-car"))
            ' Separate hyphen words report only the bad part, "farst" at 0-5.
            c.SetSeparateHyphenWords(True)
            Assert.Equal({"farst@0-5"}, BadWords(c, "farst-car"))
            Assert.Equal({"bookcar@0-7"}, BadWords(c, "bookcar"))
            c.CheckCompoundWords = True
            ' Compound checking accepts "bookcar" as two dictionary words joined.
            Assert.Empty(BadWords(c, "bookcar"))
            c = NewChecker()
            ' With XML ignored, tags, attribute values and entities are skipped. "helo" after
            ' "<b>" is reported at 3-7.
            c.IgnoreXML = True
            Assert.Equal({"helo@3-7"}, BadWords(c, "<b>helo</b> &amp; <i class=""xq"">OK</i>"))
        End Sub

        <Fact>
        Public Sub SuggestionOrder()
            Dim c As RapidSpellChecker = NewChecker()
            For Each pair As String() In New String()() {New String() {"teh", "the"}, New String() {"recieve", "receive"}, New String() {"wrld", "world"}}
                c.Check(pair(0))
                c.NextBadWord()
                Dim s As ArrayList = c.FindSuggestions()
                ' Each intended correction must be among the first three suggestions. On failure
                ' the assertion message shows the full list.
                Assert.True(s.IndexOf(pair(1)) >= 0 AndAlso s.IndexOf(pair(1)) < 3, pair(0) & ": " & String.Join(",", s.ToArray()))
            Next
            c.Check("myhouse")
            c.NextBadWord()
            Assert.Contains("my house", c.FindSuggestions().ToArray())
            c.SuggestSplitWords = False
            ' The suggestions are recomputed for the same current word, without a new Check, so
            ' the setting change alone drops "my house".
            Assert.DoesNotContain("my house", c.FindSuggestions().ToArray())
            c.SetSuggestionsMethod(RapidSpellChecker.PHONETIC_SUGGESTIONS)
            c.Check("recieve")
            c.NextBadWord()
            Assert.Equal("receive", c.FindSuggestions()(0))
        End Sub

        <Fact>
        Public Sub ChangeIgnoreAndNoCurrentWord()
            Dim c As RapidSpellChecker = NewChecker()
            c.Check("a teh cat and dgo")
            ' Before the first NextBadWord there is no current word, so asking for suggestions
            ' throws.
            Assert.Throws(Of NoCurrentBadWordException)(Sub() c.FindSuggestions())
            Assert.Equal("teh", c.NextBadWord().Word)
            ' "the" is as long as "teh", so the next bad word "dgo" stays at 14.
            c.ChangeBadWord("the")
            Dim w As BadWord = c.NextBadWord()
            Assert.Equal("dgo", w.Word)
            Assert.Equal(14, w.StartPosition)
            c.ChangeBadWord("doggie")
            ' The last bad word was just changed, so the scan is at its end.
            Assert.Null(c.NextBadWord())
            ' After IgnoreAll, later checks skip "dgo", and LookUp reports it as accepted.
            c.IgnoreAll("dgo")
            Assert.Equal({"teh@2-5"}, BadWords(c, "a teh dgo"))
            Assert.True(c.LookUp("dgo"))
            ' Position 5 is the end of "teh" at 2-5, and "dgo" is now ignored, so nothing is left
            ' to report.
            c.SetPosition(5)
            Assert.Null(c.NextBadWord())
        End Sub

        <Fact>
        Public Sub UserDictionaryFile()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "rsud" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Try
                Dim file As String = Path.Combine(folder, "user.txt")
                Dim c As RapidSpellChecker = NewChecker()
                ' Without a user dictionary, AddWord has nowhere to write and returns False.
                Assert.False(c.AddWord("zorblax"))
                ' The dictionary counts as valid while the file is still missing because its
                ' folder exists; 540 shows a missing folder makes it invalid. The file appears on
                ' the first AddWord.
                c.SetUserDictionary(file)
                Assert.True(c.userDictionary.IsValid)
                Assert.False(IO.File.Exists(file))
                Assert.True(c.AddWord("zorblax"))
                c.AddWord("Qwibble")
                ' Words are stored one per line, in the order added, with their case kept.
                Assert.Equal({"zorblax", "Qwibble"}, IO.File.ReadAllLines(file))
                Dim c2 As RapidSpellChecker = NewChecker()
                c2.SetUserDictionary(New UserDictionary(file))
                ' "zorblax" added in lower case accepts the capitalised and upper-case forms.
                ' "Qwibble" added capitalised rejects lower-case "qwibble", which sits at 17-24
                ' after "Zorblax, ZORBLAX ".
                Assert.Equal({"qwibble@17-24"}, BadWords(c2, "Zorblax, ZORBLAX qwibble, Qwibble"))
                ' User words become candidates, so "zorblax" ranks first for "zorblaxx".
                c2.SetIncludeUserDictionaryInSuggestions(True)
                c2.Check("zorblaxx")
                c2.NextBadWord()
                Assert.Equal("zorblax", c2.FindSuggestions()(0))
                Assert.False(New UserDictionary(Path.Combine(folder, "none", "x.txt")).IsValid)
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        <Fact>
        Public Sub DictFileReplacesMainList()
            Dim file As String = Path.GetTempFileName()
            Try
                IO.File.WriteAllText(file, "alpha" & vbLf & "beta" & vbLf)
                Dim c As New RapidSpellChecker("x")
                ' The file's two words replace the main word list, so only "gamma" is reported, at
                ' 11-16 after "alpha beta ".
                c.DictFilePath = file
                Assert.Equal({"gamma@11-16"}, BadWords(c, "alpha beta gamma"))
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub InlineValidatorHonoursIgnoreCapitalizedWords()
            Dim page As New System.Web.UI.Page()
            page.Controls.Add(New System.Web.UI.WebControls.TextBox() With {.ID = "TextBox1", .Text = "Zorblax is here"})
            ' The validator finds the text box through TextComponentID on the same page.
            Dim inline As New RapidSpellWInline() With {.ID = "I1", .TextComponentID = "TextBox1", .IgnoreCapitalizedWords = True}
            page.Controls.Add(inline)
            ' "Zorblax" is skipped for its capital and the rest are dictionary words, so the check
            ' reports False.
            Assert.False(inline.CheckTextBoxForErrors())
        End Sub
    End Class
End Namespace
