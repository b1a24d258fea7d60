Imports System.Text.RegularExpressions
Imports System.Web

Namespace RapidSpell

    Public Class RapidSpellPagesTests

        ''' <summary>
        ''' Each call gives a fresh file name under the site's dict folder, so tests never share a
        ''' dictionary. The file itself is not created.
        ''' </summary>
        Private Shared Function UserDictionaryPath(ByVal name As String) As String
            Return Path.Combine(SiteHost.Folder, "dict", name & Guid.NewGuid().ToString("N") & ".txt")
        End Function

        <Fact>
        Public Sub PopupCheckerListsBadWordsWithSuggestions()
            Dim main As String = SiteHost.Get("/Main.aspx")
            Assert.Contains("function popUpCheckSpellingL1(", main)
            ' The popup function and the interface object are both suffixed with the control ID L1
            ' so that several checkers can share one page.
            Assert.Contains("var rsTCIntL1 = new RSStandardInterface('TextBox1');", main)
            Assert.Contains("'IgnoreURLsAndEmailAddresses', 'AllowMixedCase'],", main)
            ' PostForm takes alternating names and values. In popup mode the checker page returns
            ' the bad words as a script array with positions and suggestions.
            Dim page As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "This sentense is fine", "mode", "popup", "InterfaceObject", "rsTCIntL1")
            Assert.Contains("var badWords = [{text:""sentense"",e:""sentense"",start:5,end:13,suggestions:[""sentence""", page)
            Assert.Contains("name='documentTextPanel'", page)
            ' No add button is offered when no user dictionary is given; 610 shows it appears once
            ' one is.
            Assert.DoesNotContain("name=""addButton""", page)
        End Sub

        <Fact>
        Public Sub SeparateCheckerPostsCorrectedTextToCallBack()
            Dim host As String = SiteHost.Get("/Separate.aspx")
            Assert.Contains("<form name=""f1""", host)
            ' The single quotes inside the onclick attribute are HTML-encoded as &#39;.
            Assert.Contains("separateCheckSpelling(document.f1, &#39;rsTCIntS1&#39;)", host)
            Assert.Contains("thisForm.textToCheck.value=eval(interfaceObjectName+'.getText()');", host)
            ' The separate mode builds a form that posts the corrected text to callBack.
            Dim page As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "a <b> & ""teh""", "mode", "separate", "callBack", "Done.aspx", "InterfaceObject", "rsTCIntL1")
            Assert.Contains("<form name='RapidSpellCheckerForm' method='POST' action='Done.aspx'", page)
            Assert.Contains("<input type='hidden' name='CorrectedText' value=''>", page)
            ' The text is written into a script string with its quotes backslash-escaped while "<"
            ' and "&" stay as they are.
            Assert.Contains("var text = ""a <b> & \""teh\"""";", page)
            ' Positions count the raw characters, markup included: "a <b> & " plus the opening
            ' quote take nine characters, so "teh" spans 9-12.
            Assert.Contains("{text:""teh"",e:""teh"",start:9,end:12", page)
        End Sub

        <Fact>
        Public Sub AddWordFromDialogAndInline()
            Dim file As String = UserDictionaryPath("dialog")
            Dim page As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "zorblax", "mode", "popup", "UserDictionaryFile", file)
            Assert.Contains("name=""addButton""", page)
            Assert.Contains("{text:""zorblax""", page)
            ' The addWord message over GET writes the word into the given user dictionary.
            SiteHost.Get("/Checker.aspx", "fMessage=addWord&GuiLanguage=ENGLISH&word=zorblax&UserDictionaryFile=" & HttpUtility.UrlEncode(file))
            Assert.Equal({"zorblax"}, IO.File.ReadAllLines(file))
            page = SiteHost.PostForm("/Checker.aspx", "textToCheck", "zorblax", "mode", "popup", "UserDictionaryFile", file)
            ' The same text is checked again with that dictionary, and the array comes back empty.
            Assert.Contains("var badWords = [    ];", page)

            ' A successful add through the helper returns an empty body and appends a second line
            ' to the file. An empty dictionary path is answered with errorContent.
            Assert.Equal("", SiteHost.PostForm("/Helper.aspx", "action", "add", "w", "qwibble", "UserDictionaryFile", file).Trim())
            Assert.Equal({"zorblax", "qwibble"}, IO.File.ReadAllLines(file))
            Assert.Contains("errorContent", SiteHost.PostForm("/Helper.aspx", "action", "add", "w", "qwibble", "UserDictionaryFile", ""))
        End Sub

        <Fact>
        Public Sub AddWordOnlyToAUserDictionaryInsideTheSite()
            ' ".." puts the file one folder above the site, so both add routes refuse it and
            ' nothing is written.
            Dim file As String = Path.Combine(SiteHost.Folder, "..", Path.GetFileName(UserDictionaryPath("outside")))
            Try
                Assert.Contains("errorContent", SiteHost.PostForm("/Helper.aspx", "action", "add", "w", "qwibble", "UserDictionaryFile", file))
                Assert.Contains("An error occured writing to the user dictionary", SiteHost.Get("/Checker.aspx", "fMessage=addWord&GuiLanguage=ENGLISH&word=qwibble&UserDictionaryFile=" & HttpUtility.UrlEncode(file)))
                Assert.False(IO.File.Exists(file))
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub DictionariesOnlyFromInsideTheSite()
            Dim inside As String = UserDictionaryPath("main")
            Dim outside As String = Path.Combine(SiteHost.Folder, "..", Path.GetFileName(inside))
            ' The outside copy has the same content, so any refusal below can only come from its
            ' location.
            IO.File.WriteAllText(inside, "zorblax" & vbLf)
            IO.File.Copy(inside, outside)
            Try
                ' The callback's second argument is the error count, here 0 because the dictionary
                ' knows "zorblax".
                Assert.Contains("parent._rsCallBack(""zorblax"", 0);", SiteHost.PostForm("/Helper.aspx", "textToCheck", "zorblax", "DictFile", inside))
                Assert.Contains("not inside the application", SiteHost.PostForm("/Helper.aspx", "textToCheck", "zorblax", "DictFile", outside))
                Assert.Contains("not inside the application", SiteHost.PostForm("/Helper.aspx", "textToCheck", "zorblax", "UserDictionaryFile", outside))
                Assert.Contains("var badWords = [    ];", SiteHost.PostForm("/Checker.aspx", "textToCheck", "zorblax", "mode", "popup", "DictFile", inside))
                Assert.Contains("not inside the application", SiteHost.PostForm("/Checker.aspx", "textToCheck", "zorblax", "mode", "popup", "DictFile", outside))
            Finally
                IO.File.Delete(outside)
            End Try
        End Sub

        <Fact>
        Public Sub InlineHelperMarksErrorsInBothTransports()
            ' An empty IAW field selects the form transport. The answer is a script calling
            ' parent._rsCallBack with the marked text and a count of 2: "teh", and the repeated
            ' "is", whose highlighted span also takes the space before it.
            Dim answer As String = SiteHost.PostForm("/Helper.aspx", "textToCheck", "a teh <b>" & vbLf & "is is", "IAW", "")
            ' "<b>" comes back HTML-encoded and the newline as \n inside the script string.
            Assert.Equal("<script type=""text/javascript"">parent._rsCallBack(""a <span class=rs_err_hl onmouseup=\""rsw_showMenu(['the','eh','t eh','teeth'],this,event)\"">teh</span> &lt;b&gt;\nis<span class=rs_err_hl onmouseup=\""rsw_showMenu(['#Remove duplicate word'],this,event)\""> is</span>"", 2);</script>", answer.Trim())
            ' The XML transport takes its options as child elements and answers with two divs.
            ' With "teh" given in IAW, only "wrld" is marked, so the count is 1, and &apos; comes
            ' back as a plain apostrophe.
            Dim xml As String = "<r><textToCheck>it&apos;s teh wrld</textToCheck><resp>xml</resp><IAW>teh</IAW><AllowMixedCase>True</AllowMixedCase></r>"
            answer = SiteHost.Request("Helper.aspx", "", xml, "text/xml", "Mozilla/5.0")
            Assert.Equal("<div id='resultContent'>it's teh <span class=rs_err_hl onmouseup=""rsw_showMenu(['weld','world'],this,event)"">wrld</span></div><div id='numberOfErrors'>1</div>", answer.Trim())
            ' The unclosed textToCheck element makes the request unreadable, and the answer is an
            ' alert script rather than a result.
            answer = SiteHost.Request("Helper.aspx", "", "<r><textToCheck>x</r>", "text/xml", "Mozilla/5.0")
            Assert.Contains("alert('An error occurred in RapidSpell", answer)
        End Sub

        <Fact>
        Public Sub ValidatorChecksTextOnPostBack()
            Dim form As String = SiteHost.Get("/Validate.aspx")
            ' The page's hidden fields come back as a flat name, value list, and they are resent
            ' so the post is accepted as a postback.
            Dim fields As List(Of String) = Tests.SiteHost.HiddenFields(form)
            Dim post = Function(text As String, hasRun As String) SiteHost.PostForm("/Validate.aspx", fields.Concat({"TextBox1", text, "L1$HAS_RUN", hasRun}).ToArray())
            ' The validator fails on a misspelling only while HAS_RUN is false; a correct text
            ' passes either way, and so does a misspelling once the checker has run.
            Assert.Contains("valid=False", post("a sentense", "false"))
            Assert.Contains("valid=True", post("a sentence", "false"))
            Assert.Contains("valid=True", post("a sentense", "true"))
        End Sub

        <Fact>
        Public Sub FinishPostsBackToLauncher()
            Dim form As String = SiteHost.Get("/Validate.aspx")
            Assert.Contains("function _rsPostBackL1(){__doPostBack('L1','');}", form)
            ' With PostBackOnFinish, the checker calls the opener's _rsPostBack function for the
            ' given client ID, and only if the opener defines it.
            Dim checker As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "ok", "mode", "popup", "PostBackOnFinish", "True", "RswlClientID", "L1")
            Assert.Contains("if (window.opener._rsPostBackL1) window.opener._rsPostBackL1();", checker)
            Dim fields As List(Of String) = Tests.SiteHost.HiddenFields(form)
            ' The value follows its name in the list, so setting it to "L1" marks the post as
            ' raised by the checker control, which the page answers with "finished".
            fields(fields.IndexOf("__EVENTTARGET") + 1) = "L1"
            Assert.Contains("finished", SiteHost.PostForm("/Validate.aspx", fields.Concat({"TextBox1", "fine", "L1$HAS_RUN", "true"}).ToArray()))
        End Sub
        <Fact>
        Public Sub InlineTextBoxIsAFrameOnlyForCompatibleBrowsers()
            ' The default client gets the inline box as an iframe with its config keys and values,
            ' while the real text box stays hidden at 21px.
            Dim firefox As String = SiteHost.Get("/Main.aspx")
            Assert.Contains("<iframe id=""IB1_IF"" src='/MimeVex_RapidSpell_Web_Common/blank.html'", firefox)
            Assert.Contains("rsw_config[rsw_config.length] = {keys:[""elementID"",""enabled"",""multiline"",", firefox)
            Assert.Contains("values:[""IB1_IF"",true,false,""'RS_SingleLineTB'"",""'21px'"",""'155px'""", firefox)
            Assert.Contains("<input type=""text"" name=""IB1"" id=""IB1"" style=""height:21px;width:155px;display:none;"" />", firefox)
            ' A Chromium user agent instead gets a visible plain input at 22px and no iframe.
            Dim chromium As String = SiteHost.Request("Main.aspx", "", Nothing, Nothing, "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.0.0 Safari/537.36")
            Assert.DoesNotContain("IB1_IF", chromium)
            Assert.Contains("<input type=""text"" name=""IB1"" id=""IB1"" style=""height:22px;width:155px;"" />", chromium)
        End Sub

        ' Runs the multiple's own script with the launcher, the inline checker and the window
        ' standing in for the page: the button, then each box's Finish.
        Private Shared Function RunMultiple(ByVal script As String) As String
            ' Every stub pushes its name onto log, and window.open returns a fake window whose
            ' close is logged too. NotifyDone is called twice, once for each checked box, before
            ' the log is printed.
            Return WebMisc.NodeJs.Run("var log = [];" & _
                "var window = {open: function () { log.push('open'); return {closed: false, focus: function () {}, close: function () { log.push('close'); } }; }};" & _
                "function alert(m) { log.push('alert ' + m); }" & _
                "function popUpCheckSpellingL1(o) { log.push('popup ' + o); }" & _
                "var rsTCIntL1 = {getText: function () { return 'teh'; }};" & _
                "var I1_SpellChecker = {state: 'edit', OnSpellButtonClicked: function () { log.push('inline I1'); }};" & _
                script & vbLf & "M1_RunSpellCheck(true); M1_NotifyDone(true); M1_NotifyDone(true); console.log(log.join('|'));")
        End Function

        <Fact>
        Public Sub MultipleChecksEachBoxInTurnThenFinishes()
            Dim main As String = SiteHost.Get("/Main.aspx")
            Assert.Contains("<input type='hidden' name='FinishedListener' value='M1_NotifyDone'>", main)
            Assert.Contains("I1_SpellChecker.finishedListener = 'M1_NotifyDone';", main)
            Assert.Contains("onClick=""M1_RunSpellCheck(true)""", main)
            ' Singleline lets the lazy .*? cross line breaks, and it stops at the first </script>,
            ' which ends the M1 block.
            Dim script As String = Regex.Match(main, "<span id=""M1""><script type=text/javascript>(.*?)</script>", RegexOptions.Singleline).Groups(1).Value
            Dim steps As String = RunMultiple(script)
            ' The popup window opens first, then L1's popup check runs, then the inline check of
            ' I1; the window is closed before the completion alert.
            Assert.Equal("open|popup rsTCIntL1|inline I1|close|alert The Spelling Check Is Complete.", steps)
            Dim checker As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "teh", "mode", "popup", "InterfaceObject", "rsTCIntL1", "FinishedListener", "M1_NotifyDone", "InformFinishListenerOfState", "True")
            ' With InformFinishListenerOfState, the checker passes spellCheckFinished to the
            ' opener's listener, again only if the listener exists.
            Assert.Contains("if (window.opener.M1_NotifyDone) window.opener.M1_NotifyDone(spellCheckFinished);", checker)
        End Sub

        <Fact>
        Public Sub MultipleOpensThePopupAfterAnInlineChecker()
            Dim main As String = SiteHost.Get("/Main.aspx")
            Dim script As String = Regex.Match(main, "<span id=""M1""><script type=text/javascript>(.*?)</script>", RegexOptions.Singleline).Groups(1).Value
            ' The same two boxes with the inline checker listed first.
            script = script.Replace("[""L1"",""I1""]", "[""I1"",""L1""]").Replace("['L','I']", "['I','L']")
            Dim steps As String = RunMultiple(script)
            ' The inline box runs without a window, and the popup window opens only when the popup
            ' box is reached.
            Assert.Equal("inline I1|open|popup rsTCIntL1|close|alert The Spelling Check Is Complete.", steps)
        End Sub
    End Class
End Namespace
