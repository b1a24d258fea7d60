' Builds JavaScript and HTML fragments as strings for a spell-check popup page and the window that
' opened it; the caller concatenates them into the page. `getMainBodyJS` supplies the client-side
' engine and declares its globals with defaults. `getGlobalVarsJS` and `getDocumentTextBoxStyleJS`
' reassign those globals, and `getFinishFunctionJS` and `getGlobalFuncsJS` define how results and
' the finished event reach the opener. The generated functions call each other by name (`finish`,
' `refresh`, `postFinishedEventToOpener`), so every fragment a page uses must be emitted into the
' same document.
Imports System.Web.UI
Namespace RapidSpell
    Friend Class JSProv
        ''' <summary>
        ''' Read once, when the type is first initialized, so later changes to the `Globals` value
        ''' are not seen by the include builders below.
        ''' </summary>
        Private Shared clientFilesFolder As String = Globals.clientFilesFolder

        ''' <summary>
        ''' Chains any existing `document.onclick` handler, calling it without the event. It then
        ''' calls `rsw_hideCM` unless the click target or its parent has class `rs_err_hl`.
        ''' </summary>
        Public Shared rsw_includes As String = "<script type='text/javascript'>var oldEvt2 = document.onclick; document.onclick = " & _
                           "function(ev) { if (oldEvt2) oldEvt2();var gEvent;if(window.event){gEvent=window." & _
                           "event;}else{gEvent=ev;}var gTar;if(gEvent.target){gTar=gEvent.target} else {gTa" & _
                           "r = gEvent.srcElement;}var gParent; if(gTar!=null && gTar.parentNode){gParent=g" & _
                           "Tar.parentNode;} else {gParent=gTar.parentElement;}if(gTar!=null && gTar.classN" & _
                           "ame!='rs_err_hl' && (gParent==null || gParent.className!='rs_err_hl')) rsw_hideC" & _
                           "M(); } </script>"
        ''' <summary>
        ''' Keeps any previous `window.onload` handler, running it before `rsw__init`.
        ''' </summary>
        Public Shared rsw_TB_includes As String = "<script>var oldEvt = window.onload; window.onload = function() { if (oldEvt) oldEvt(); rsw" & _
                           "__init(); };</script>"
        ''' <summary>
        ''' The returned script runs on frame load. It sets the parent frame's first-form
        ''' `addButton` caption to `addButtonText`, inserted as is between single quotes, and
        ''' re-enables it. This is the button that `addCurrent` in `getMainBodyJS` disables while a
        ''' word is being added.
        ''' </summary>
        Public Shared Function getAddButtonInformJS(ByVal addButtonText As String) As String
            Return "<script>function inform(){if(parent.document.forms[0].addButton){parent.document.forms" & _
                           "[0].addButton.value='" & addButtonText & "';parent.document.forms[0].addButton.d" & _
                           "isabled=false;}}window.onload=inform;</script>"
        End Function
        Public Shared Function getDocumentTextBoxStyleJS() As String
            ' The returned text leaves a double-quoted literal open, ending in a backslash that
            ' continues the literal onto the next line. It therefore needs following output that
            ' closes the string, as the leading `";` of `getGlobalVarsJS` does.
            Return " documentTextBoxStyle = ""    \"
        End Function
        ''' <summary>
        ''' `finishedText` is placed between double quotes without encoding.
        ''' </summary>
        Public Shared Function getFinishedMessageJS(ByVal finishedText As String) As String
            Return "alert(""" & finishedText & """);"
        End Function
        ''' <summary>
        ''' Defines the client `finish(closeWindow)`. In popup mode it returns the corrected text
        ''' either through `interfaceObject.setText` or, when `callBack` is set, by eval-assigning
        ''' the opener field named by `callBack`; `document.all` selects the path without
        ''' `.document.`. In other modes it copies the text into `CorrectedText` and submits the
        ''' form. `refresh` calls `finish()` with no argument, so `closeWindow` is undefined there
        ''' and the `finishClosesWindow` branch takes its else path.
        ''' </summary>
        Public Shared Function getFinishFunctionJS(ByVal openerWindow As String, _
                            ByVal interfaceObject As String, _
                            ByVal createdPopUpWindow As Boolean, _
                            ByVal finishClosesWindow As Boolean, _
                            ByVal isIEBrowser As Boolean) As String
            Dim optionalUnloadEventCancel As String = "onunload"
            Dim finishFuncJS As String
            ' For example, `openerWindow` "opener" and `interfaceObject` "rs1" yield `var
            ' interfaceObject = opener.rs1;`. With `Nothing` it yields `var interfaceObject;`,
            ' which leaves it undefined, so the `setText` call is skipped.
            finishFuncJS = "var interfaceObject" + IIf(interfaceObject Is Nothing, "", " = " & openerWindow & "." + interfaceObject) + ";function finish(closeWindow){if(mode == ""popup""){if(callBack==""""){if (inte" & _
                           "rfaceObject) interfaceObject.setText(text);} else {if(document.all){eval('" & openerWindow & ".'+callBack+" & _
                           "'.value= text');} else{ eval('" & openerWindow & ".document.'+callBack+'.value= text') ;}}"
            ' A window this code created itself is always closed after the text is returned.
            If (createdPopUpWindow) Then
                finishFuncJS += "this.close();"
            ElseIf (finishClosesWindow) Then
                ' Nulling `onunload` before posting stops `windowClosing` from running later and
                ' posting the finished event a second time.
                finishFuncJS += "if(closeWindow==true){this.close();} else { window." + optionalUnloadEventCancel + "=nul" & _
                           "l;postFinishedEventToOpener();}"
            Else
                finishFuncJS += "window." + optionalUnloadEventCancel + "=null;postFinishedEventToOpener();"
            End If
            ' Closes the popup-mode branch opened in the first fragment and appends the non-popup
            ' submit path.
            Return finishFuncJS + "} else { document.forms[0].CorrectedText.value = text;document.forms[0].submit" & _
                           "();}}"
        End Function
        Public Shared Function getFormOnSubmitJS() As String
            ' Cancels the form's submission and runs `change()` instead, so submitting the form
            ' applies the current word rather than posting back.
            Return "document.forms[0].onsubmit=RSWonSubmit;function RSWonSubmit(){change(); return f" & _
                           "alse;}"
        End Function
        ''' <summary>
        ''' Emits `windowClosing`, wired to `onunload`, and `postFinishedEventToOpener`.
        ''' `finishedListener` must not be `Nothing`, because `Equals` is called on it; an empty
        ''' string disables the event. Each opener call is guarded by an existence check on the
        ''' opener object.
        ''' </summary>
        Public Shared Function getGlobalFuncsJS(ByVal subDomainOperation As Boolean, _
                            ByVal postBackOnFinish As Boolean, _
                            ByVal openerWindow As String, _
                            ByVal rswlClientID As String, _
                            ByVal finishedListener As String, _
                            ByVal informFinishListenerOfState As Boolean, _
                            ByVal isIEBrowser As Boolean) As String
            Dim optionalUnloadEventCancel As String = "onunload"
            Dim ret As String = ""

            ' Assigns `onload` directly, replacing any handler already set on the popup window.
            ret += "window.onload=refresh;"
            ret += "window." + optionalUnloadEventCancel + "=windowClosing;"
            'Name conflict in windowClose function (IE sees it as Window.Close - not windowClosing()) call another name
            ret += "function windowClosing(){"

            If (postBackOnFinish) Then
                ' For example, opener "opener" and client ID "RSWL1" produce `if
                ' (opener._rsPostBackRSWL1) opener._rsPostBackRSWL1();`.
                ret += "if (" + openerWindow + "._rsPostBack" + rswlClientID + ") " + openerWindow + "._rsPostBack" + rswlClientID + "();"
            End If
            If (Not finishedListener.Equals("")) Then
                ret += "postFinishedEventToOpener();"
            End If
            ret += "}" + Microsoft.VisualBasic.vbCrLf
            ret += "    function postFinishedEventToOpener(){ "
            If (Not finishedListener.Equals("")) Then
                If (informFinishListenerOfState) Then
                    ' Passes `spellCheckFinished`, which `refresh` sets to true only after the
                    ' last word, so the listener can tell a completed check from a window closed
                    ' early.
                    ret += "if (" + openerWindow + "." + finishedListener + ") " + openerWindow + "." + finishedListener + "(spellCheckFinished);"
                Else
                    ret += "if (" + openerWindow + "." + finishedListener + ") " + openerWindow + "." + finishedListener + "();"
                End If
            End If
            Return ret + " }"
        End Function

        ''' <summary>
        ''' The assignments override the defaults declared by `getMainBodyJS`'s `var` statements, so
        ''' they only take effect when emitted after that script. The leading `";` closes the string
        ''' left open by `getDocumentTextBoxStyleJS`.
        ''' </summary>
        Public Shared Function getGlobalVarsJS(ByVal mode As String, _
                            ByVal ignoreXML As Boolean, _
                            ByVal callBack As String, _
                            ByVal userDictionaryFile As String) As String
            ' Every string value passes through `jsStringEncode`. `showXMLTags` is the lower-cased
            ' inverse of `ignoreXML`, for example `ignoreXML` True gives `showXMLTags=false`.
            Return "    "";mode='" + jsStringEncode(mode) + "';showXMLTags=" + (Not ignoreXML).ToString.ToLower() + ";callBack='" & _
                           "ack".Substring(0, 0) + jsStringEncode(callBack) + "';userDicFile='" + jsStringEncode(userDictionaryFile) + "';"
        End Function

        Private Shared Function jsStringEncode(ByVal s As String) As String
            If s Is Nothing Then Return ""
            ' The capacity is only an initial size; escapes make the result longer.
            Dim sb As New System.Text.StringBuilder(s.Length)
            For Each c As Char In s
                Dim code As Integer = AscW(c)
                If c = "\"c Then
                    sb.Append("\\")
                ElseIf code < 32 OrElse c = "'"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c OrElse code = &H2028 OrElse code = &H2029 Then
                    sb.Append("\u").Append(code.ToString("x4"))
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Emits the client engine. `refresh` draws `text` into `documentTextPanel` with the
        ''' current bad word in a highlight span and fills the suggestions. The action functions
        ''' record history, then call `nextWord`, whose post-increment loop always advances at least
        ''' one index, skips ignored ones, and calls `refresh`. Past the end, `refresh` shows plain
        ''' text, alerts, and calls `finish`. `scriptFilterLevel` feeds `ftr` bit flags: 1 strips
        ''' script elements, 2 on* attributes, 4 javascript: attributes, 8 PUBLIC: elements. For
        ''' example, 7 applies 4, 2, then 1, and values outside 1–15 leave text unchanged.
        ''' `textToHtml` turns `\n`, `\r` or `\r\n` into `&lt;br&gt;`, depending on the two flags.
        ''' </summary>
        Public Shared Function getMainBodyJS(ByVal noSuggestionsText As String, _
                            ByVal useBackSlashR As Boolean, _
                            ByVal useBackSlashN As Boolean, _
                            ByVal scriptFilterLevel As Integer, _
                            ByVal removeDuplicateWordText As String, _
                            ByVal finishedMessageJS As String, _
                            ByVal noErrorsMessageJS As String, _
                            ByVal changeNotifyCode As String, _
                            ByVal addingText As String, _
                            ByVal guiLanguage As LanguageType, _
                            ByVal subDomainOperation As Boolean, _
                            ByVal openerWindow As String, _
                            ByVal enableUndo As Boolean, _
                            ByVal CSSLink As String) As String
            ' `changeWord` splices the word box into `text` and shifts later offsets by the length
            ' difference; for example, replacing "thier" at [0,5) with "the" gives delta -2, so a
            ' word at [8,13) moves to [6,11). When `duplicateWord` is set and the box is empty,
            ' `start` is decremented first, so "the the" with the second word at [4,7) loses "
            ' the". `cp` copies only array slots, not the word objects, so snapshots store offsets
            ' separately via `getIndices`. With `enableUndo` off, `updateHistory` is empty and
            ' undo does nothing.
            Return "var spellCheckFinished=false;var duplicateWord=false;" & _
                           "var showXMLTags=true;var userDicFile='';var mode='popup';var callBack='';var cur" & _
                           "rentWordIndex=0;var ignoreWordIndexes=new Array();var documentTextBoxStyle=""<s" & _
                           "tyle></style>"";var hist = new Array();" & vbTab & "var histPtr=0;function updateHistory(){" & vbTab & _
                           IIf(enableUndo, "var curChecking = -1;" & vbTab & "if(" & openerWindow & " != null && typeof (" & openerWindow & ".currentlyChecking) !=" & _
                           " 'undefined')" & vbTab & "curChecking = " & openerWindow & ".currentlyChecking;" & vbTab & "var fieldDisEl = document.getElementById(rsw_fieldDispl" & _
                           "ayTextLabelID);" & vbTab & "var elHTML = """";" & vbTab & vbTab & "if(fieldDisEl)elHTML = fieldDisEl.innerHTML;" & vbTab & "hist[histPtr] = [cp(i" & _
                           "gnoreWordIndexes), currentWordIndex, text, cp(badWords), interfaceObject, curChe" & _
                           "cking, getIndices(badWords), elHTML];" & vbTab & "histPtr++;", "") & "}function undoChange(){" & vbTab & "activateButtons();if(histPtr>0){" & vbTab & "histPtr--;" & vbTab & "if(hist[histPt" & _
                           "r][4]!=interfaceObject)interfaceObject.setText(text);ignoreWordIndexes = hist[hi" & _
                           "stPtr][0];currentWordIndex = hist[histPtr][1];text = hist[histPtr][2];badWords =" & _
                           " hist[histPtr][3];interfaceObject = hist[histPtr][4];" & vbTab & "var curChecking = hist[histPtr" & _
                           "][5];" & vbTab & "if(typeof (" & openerWindow & " != null && " & openerWindow & ".currentlyChecking) != 'undefined' && curChecking>-1)" & _
                           openerWindow & ".currentlyChecking = curChecking;setIndices(badWords, hist[histPtr][6]);var elHTML = h" & _
                           "ist[histPtr][7];var fieldDisEl = document.getElementById(rsw_fieldDisplayTextLab" & _
                           "elID);if(fieldDisEl)fieldDisEl.innerHTML = elHTML;" & vbTab & "hist.length = histPtr+1;refres" & _
                           "h();" & vbTab & "}" & vbTab & vbTab & "}" & vbTab & vbTab & "function cp(ary){var bry = new Array();" & vbTab & "for(var i=0; i<ary.length; i++)" & vbTab & "bry[" & _
                           "i] = ary[i];return bry;" & vbTab & "}function getIndices(bw){var a = new Array();for(var i=0; i<" & _
                           "bw.length; i++)a[i] = [bw[i].start, bw[i].end];return a;" & vbTab & "}function setIndices(bw, a" & _
                           "){" & vbTab & "for(var i=0; i<bw.length; i++){" & vbTab & "bw[i].start=a[i][0];bw[i].end=a[i][1];" & vbTab & "}return a;" & vbTab & "}fun" & _
                           "ction change(){updateHistory();if(currentWordIndex<badWords.length){changeWord(c" & _
                           "urrentWordIndex);nextWord();}}function changeAll() {updateHistory(); if (current" & _
                           "WordIndex < badWords.length) { var currentWord = badWords[currentWordIndex].text" & _
                           "; changeWord(currentWordIndex); for (var i = currentWordIndex + 1; i < badWords." & _
                           "length; i++) { if (!ignoreWordIndexes[i] && badWords[i].text == currentWord) { ch" & _
                           "angeWord(i); ignoreWordIndexes[i] = true; } } nextWord(); }}function ignoreCurrent" & _
                           "(){updateHistory();if(currentWordIndex<badWords.length){nextWord();}}function ig" & _
                           "noreAll(){updateHistory(); if (currentWordIndex < badWords.length) { var current" & _
                           "Word = badWords[currentWordIndex].text; for (var i = currentWordIndex + 1; i < b" & _
                           "adWords.length; i++) {  if (!ignoreWordIndexes[i] && badWords[i].text == currentW" & _
                           "ord) {  ignoreWordIndexes[i] = true;  } } nextWord(); }}function changeSuggestio" & _
                           "ns(){var suggestion=document.forms[0].suggestions.options[document.forms[0].sugg" & _
                           "estions.selectedIndex].text;if(suggestion!=""" & noSuggestionsText & """){document.forms[0].word.value=su" & _
                           "ggestion;}}function deactivateButtons(){if(document.forms[0].changeButton!=null)" & _
                           "document.forms[0].changeButton.disabled=true;if(document.forms[0].changeAllButto" & _
                           "n!=null)document.forms[0].changeAllButton.disabled=true;if(document.forms[0].ign" & _
                           "oreButton!=null)document.forms[0].ignoreButton.disabled=true;if(document.forms[0" & _
                           "].ignoreAllButton!=null)document.forms[0].ignoreAllButton.disabled=true;if(docum" & _
                           "ent.forms[0].addButton!=null)document.forms[0].addButton.disabled=true;}function" & _
                           " activateButtons(){if(document.forms[0].undoButton!=null)document.forms[0].undoB" & _
                           "utton.disabled=false;if(document.forms[0].changeButton!=null)document.forms[0].c" & _
                           "hangeButton.disabled=false;if(document.forms[0].changeAllButton!=null)document.f" & _
                           "orms[0].changeAllButton.disabled=false;if(document.forms[0].ignoreButton!=null)d" & _
                           "ocument.forms[0].ignoreButton.disabled=false;if(document.forms[0].ignoreAllButto" & _
                           "n!=null)document.forms[0].ignoreAllButton.disabled=false;if(document.forms[0].ad" & _
                           "dButton!=null)document.forms[0].addButton.disabled=false;}function nextWord(){wh" & _
                           "ile(currentWordIndex++<badWords.length&&ignoreWordIndexes[currentWordIndex]);if(" & _
                           "currentWordIndex>=badWords.length){deactivateButtons();} else {}refresh();}funct" & _
                           "ion textToHtml(t){ if(showXMLTags){ var ltexp = new RegExp(""<""); while(ltexp.te" & _
                           "st(t))t = t.replace(ltexp, ""&lt;""); " & vbTab & "var gtexp = new RegExp("">"");" & vbTab & "while(gtexp.t" & _
                           "est(t)) t = t.replace(gtexp, ""&gt;""); } else {} var newlineexp = new RegExp(""" & IIf(Not useBackSlashR AndAlso Not useBackSlashN, "\n", "") & IIf(useBackSlashR, "\r", "") & IIf(useBackSlashN, "\n", "") & """);while(newlineexp.test(t))t = t.replace" & _
                           "(newlineexp, ""<br>"");return t; }" & vbLf & "function refresh(){if" & _
                           "(currentWordIndex<badWords.length){var html=""<html>"";html+='<head>';html+=docu" & _
                           "mentTextBoxStyle;html+=""" & IIf(CSSLink IsNot Nothing AndAlso CSSLink <> String.Empty = True, CSSLink, "") & IIf(subDomainOperation = True, "<scr""+""ipt>document.domain='spellcheck." & _
                           "example';</scri""+""pt>", "") & "<""+""script TYPE='text/javascript'""+"">\n"";html+="" " & _
                           "function getPageCoords (el) {\n"";html+=""  var coords = {x: 0, y: 0};\n"";h" & _
                           "tml+=""  do {\n"";html+=""    coords.x += el.offsetLeft;\n"";html+=""    coords.y " & _
                           "+= el.offsetTop;\n"";html+=""  }\n"";html+=""  while ((el = el.offsetParent));\n"";html" & _
                           "+=""  return coords;\n"";html+=""}\n"";html+=""function scrollIntoView(el) {\n""" & _
                           ";html+=""  var coords = getPageCoords(el);\n"";html+=""  window.scrollTo (coo" & _
                           "rds.x, coords.y);\n"";html+=""}\n"";html+=""<""+""/script""+"">"";html+='</he" & _
                           "ad>';html+='<body marginwidth=4 marginheight=4 topmargin=4 leftmargin=4>';html+=" & _
                           "ftr(textToHtml(text.substring(0,badWords[currentWordIndex].start))," & scriptFilterLevel & ");html+='<span id=" & _
                           """highlight"" class=""badWordHighlight"">';html+=ftr(text.substring(badWords[cu" & _
                           "rrentWordIndex].start,badWords[currentWordIndex].end)," & scriptFilterLevel & ");" & _
                           "html+='</span>';html+=ftr(textToHtml(text.substring(badWords[currentWordIndex].e" & _
                           "nd,text.length))," & scriptFilterLevel & ");html+='</body></html>';documentTextP" & _
                           "anel.document.write(html);documentTextPanel.document.close();documentTextPanel.s" & _
                           "crollIntoView(documentTextPanel.document.getElementById(""highlight""));docu" & _
                           "ment.forms[0].suggestions.options.length=0;var n=badWords[currentWordIndex].sugg" & _
                           "estions.length;if(n==0){document.forms[0].word.value=badWords[currentWordIndex]." & _
                           "text;document.forms[0].suggestions.options[0]=new Option(""" & noSuggestionsText & """);}else if " & _
                           "(badWords[currentWordIndex].suggestions[0]==""" & removeDuplicateWordText & """){" & vbTab & "document.forms[0].suggestions.options[0]=new Option(" & _
                           "badWords[currentWordIndex].suggestions[0]);document.forms[0].suggestions.selecte" & _
                           "dIndex=0;document.forms[0].word.value='';duplicateWord=true;}else{" & vbTab & "document.fo" & _
                           "rms[0].word.value=badWords[currentWordIndex].suggestions[0];" & vbTab & "for(var i=0;i<n" & _
                           ";i++){" & vbTab & vbTab & "document.forms[0].suggestions.options[i]=new Option(badWords[currentW" & _
                           "ordIndex].suggestions[i]);" & vbTab & "}" & vbTab & "document.forms[0].suggestions.selectedIndex=0;dupl" & _
                           "icateWord=false;}document.forms[0].word.select();}else{var html="""";html+='<hea" & _
                           "d>';html+=documentTextBoxStyle;html+='" & IIf(CSSLink IsNot Nothing AndAlso CSSLink <> String.Empty = True, CSSLink, "") & IIf(subDomainOperation = True, "<scr'+'ipt>document.domain=""spellcheck.example"";</scri'+'pt>", "") & "</head>';html+='<b" & _
                           "ody marginwidth=4 marginheight=4 topmargin=4 leftmargin=4>';html+=textToHtml(te" & _
                           "xt);html+='</body>';documentTextPanel.document.write(html);documentTextPanel.do" & _
                           "cument.close();document.forms[0].word.value="""";document.forms[0].suggestions.o" & _
                           "ptions.length=0;document.forms[0].suggestions.options[0]=new Option(""" & noSuggestionsText & """);if(badWor" & _
                           "ds.length>0){" & finishedMessageJS & "} else {" & noErrorsMessageJS & "} " & vbCrLf & _
                           " spellCheckFinished=true;finish();" & vbTab & "}}function changeWord(index){" & _
                           changeNotifyCode & _
                           " var newText="""";if(duplicateWord && document.forms[0].word.value==''){badWo" & _
                           "rds[index].start--;} newText+=text.substring(0,badWords[index].start);newText+=d" & _
                           "ocument.forms[0].word.value;newText+=text.substring(badWords[index].end,text.len" & _
                           "gth);moveWordOffsets(document.forms[0].word.value.length-text.substring(badWords" & _
                           "[index].start,badWords[index].end).length,index+1);text=newText;}function moveWo" & _
                           "rdOffsets(delta,start){for(i=start;i<badWords.length;i++){badWords[i].start+=del" & _
                           "ta;badWords[i].end+=delta;}}" & vbLf & "function addCurrent(){var currentWord = badWords[currentWordIndex].text;if(" & _
                           "document.forms[0].addButton){document.forms[0].addButton.value=""" & addingText & """;document.forms[0].addButton.disabled=true;} addWordFrame" & _
                           ".location.href=document.location.href + ""?fMessage=addWord&UserDictionaryFile=" & _
                           """ + escape(userDicFile) + ""&word="" + badWords[currentWordIndex].e + ""&GuiLang" & _
                           "uage=" & guiLanguage.ToString() & """;ignoreAll();}" & vbLf & _
                           " function ftr(tt, level){ switch(level){ case 1: return fsb( tt ); break; case 2: return feh( tt ); break; case 3: return ftr(ftr(tt,2),1); break; case 4: return fu( tt ); break; case 5: return ftr(ftr(tt,4),1); break; case 6: return ftr(ftr(tt,4),2); break; case 7: return ftr(ftr(tt,6),1); break; case 8: return fb(tt); break; case 9: return ftr(ftr(tt,8),1); break; case 10: return ftr(ftr(tt,8),2); break; case 11: return ftr(ftr(tt,10),1); break; case 12: return ftr(ftr(tt,8),4); break; case 13: return ftr(ftr(tt,12),1); break; case 14: return ftr(ftr(tt,12),2); break; case 15: return fsb( feh( fu( fb(tt) ) ) ); break; default: return tt; break; } } " & _
                           " function fsb(tt){ var exp = new RegExp(""<script([^<])*<([ ])*/([ ])*script([ ])*""+"">"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """"); var exp = new RegExp(""<script([^<])*/([ ])*>"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """");  var exp = new RegExp(""<script([^<])*>"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """"); return tt; } " & _
                           " function feh(tt){ var exp = new RegExp(""(<([^>])*)on([^ |^=)*([ |=])*=([ |=])*([^ |^>])*(([^>])*>)"", ""i""); while(exp.test(tt))tt = tt.replace(exp, ""$1$6""); return tt; } " & _
                           " function fu(tt){ var exp = new RegExp(""(<([^>])*)([ |=])*=([ |=])*([^ |^>])*javascript:([^ |^>])*(([^>])*>)"", ""i""); while(exp.test(tt))tt = tt.replace(exp, ""$1$7""); return tt; } " & _
                           " function fb(tt){ var exp = new RegExp(""<PUBLIC([ ])*:([^<])*<([ ])*/PUBLIC([ ])*""+"">"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """"); var exp = new RegExp(""<PUBLIC([ ])*:([^<])*/([ ])*>"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """");  var exp = new RegExp(""<PUBLIC([ ])*:([^<])*>"", ""i""); while(exp.test(tt))tt = tt.replace(exp, """"); return tt } "
        End Function

        ''' <summary>
        ''' `noErrorsText` is placed between double quotes without encoding.
        ''' </summary>
        Public Shared Function getNoErrorsMessageJS(ByVal noErrorsText As String) As String
            Return "alert(""" & noErrorsText & """);"
        End Function
        ''' <summary>
        ''' Builds two stylesheet links, `rs_style.css` and `menu.css`, both under
        ''' `clientFilesFolder`.
        ''' </summary>
        Public Shared Function rsw_CSS_includes(ByVal page As Page) As String
            Return "<LINK href='" + clientFilesFolder + "rs_style.css' type='text/css' rel='stylesheet'><LINK" & _
                           " href='" + clientFilesFolder + "menu.css' type='text/css' rel='stylesheet'>"
        End Function
        ''' <summary>
        ''' Loads `inline.js` from `clientFilesFolder` and sets `rsw_rs_styleURL` to the
        ''' `rs_style.css` path in the same folder.
        ''' </summary>
        Public Shared Function rsw_INLINE_includes(ByVal page As Page) As String
            Return "<script type='text/javascript' src='" & clientFilesFolder & "inline.js'></script><script " & _
                           "type='text/javascript'>rsw_rs_styleURL = '" & clientFilesFolder & "rs_style.css';</script>"

        End Function
    End Class

End Namespace
