Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports MimeVex.RapidSpell.Design
Namespace RapidSpell

	''' <summary>
	''' Implements a spell check launcher control for web pages.
	''' </summary>
	<DefaultProperty("TextComponentName") _
	, ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.RapidSpellWebLauncher.bmp") _
	, Designer(GetType(RapidSpellWebLauncherDesigner)) _
	, TypeConverter(GetType(ExpandableObjectConverter)), PersistChildren(False), ParseChildren(True) _
	> _
	Public Class RapidSpellWebLauncher
		Inherits WebControl
		Implements INamingContainer, System.Web.UI.IPostBackEventHandler, System.Web.UI.IValidator

		''' <param name="e">Not used.</param>
		'''<summary>Occurs when the spell check is complete (and PostBackOnFinish is true).</summary>
		<Description("Fired when the spell check is finished AND PostBackOnFinish==true.")> _
		Public Event Finish As EventHandler

		''' <summary>
		''' Field initializers run before this body, so _button already exists when updateUIText
		''' sets its label and when it is added here. Both hidden field and button become child
		''' controls once, at construction, not per request.
		''' </summary>
		Public Sub New()
			updateUIText()
			' The fixed ID gives the hidden field a predictable ClientID under this naming
			' container; the popup script looks it up by that ClientID to flip it to 'true'.
			validationRun.ID = "HAS_RUN"
			Me.Controls.Add(validationRun)
			' "false" is the exact string Validate compares against. On a postback, the value the
			' browser posted replaces it when the field loads its post data.
			validationRun.Value = "false"
			Me.Controls.Add(_button)
		End Sub

		''' <param name="e">Not used.</param>
		''' <summary>Raises the Finish event.</summary>
		Protected Overridable Sub OnFinish(ByVal e As EventArgs)
			' The argument is passed through unchanged; RaisePostBackEvent always supplies a new
			' empty EventArgs.
			RaiseEvent Finish(Me, e)
		End Sub

		''' <param name="output">[Internal use only] - Used to write the html output to.</param>
		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not call this method.</summary>
		Protected Overrides Sub RenderContents(ByVal output As HtmlTextWriter)
			DoRender(output)
		End Sub

		Private _separateHyphenWords As Boolean = False

		''' <summary>
		''' Writes the hidden run flag, the shared JS helpers, the mode-specific launch script and
		''' finally the button. The js string built in either branch becomes the button's onClick,
		''' so it must be assigned before the ShowButton block at the end.
		''' </summary>
		Private Sub DoRender(ByVal output As HtmlTextWriter)
			' The fixed key means the assembly name comment appears once per page, however many
			' launchers the page holds.
			Page.RegisterStartupScript("rsw_version", "<!-- " + System.Reflection.Assembly.GetExecutingAssembly().FullName + "-->")
			' The defaults need Page to resolve resource URLs, so they are filled at render time
			' rather than in field initializers. They are stored back in the fields, so later
			' renders keep the resolved value.
			If _sslFriendlyPage Is Nothing OrElse _sslFriendlyPage = "" Then _sslFriendlyPage = Globals.resourceURL(Page, "blank.html")
			If _modalHelperURL Is Nothing OrElse _modalHelperURL = "" Then _modalHelperURL = Globals.resourceURL(Page, "RapidSpellModalHelper.html")
			Dim js As String = ""

			' Rendered first so the element addressed by validationRun.ClientID is part of the
			' form that posts back.
			validationRun.RenderControl(output)

			output.WriteLine("<!-- This page contains code (for RapidSpell) that is the copyright of MimeVex Inc. 2002-2006 -->")
			output.WriteLine("<!-- RapidSpell Web .NET v3 -->")

			' Using ClientID makes the JS interface object name (rsTCInt + ClientID) unique per
			' launcher. It must be set before the js strings and writeJSInterface read it.
			uniqueJSInterfaceObjectSuffix = Me.ClientID

			' escQuotes and escEntities are written by every launcher; each copy has the same
			' body, so a later definition replaces an earlier one with identical behaviour.
			output.Write("<script language='JavaScript' type='text/Javascript'>" & _
			"function escQuotes(text){" & _
			"  var rx = new RegExp(""\"""", ""g"");" & _
			" return text.replace(rx,""&#34;"");" & _
			"}")
			' The popup script calls escEntities first and escQuotes second, so the '&' of the
			' '&#34;' produced by escQuotes is not escaped again. Example: a"& becomes a"&amp; and
			' then a&#34;&amp;.
			output.Write("function escEntities(text){" & _
				"var rx = new RegExp(""&"", ""g"");" & _
				" return text.replace(rx,""&amp;"");" & _
				"}")
			output.Write("</script>")

			' The comparison is case-sensitive and Mode must not be Nothing. Any value other than
			' exactly "popup", including "Popup", takes the separate-page branch.
			If _mode.Equals("popup") Then
				' The function name carries ClientID so several launchers on one page each get
				' their own popup launcher.
				js = "popUpCheckSpelling" + Me.ClientID + "('rsTCInt" & uniqueJSInterfaceObjectSuffix & "')"
				' The document.domain line is written only when _documentDomain is not Nothing.
				If Not (_documentDomain Is Nothing) Then
					output.Write("<script language='JavaScript'>document.domain=""" & _documentDomain & """;</script>" + vbLf)
				End If
				' spellBoot is one page-global variable shared by all launchers. Each call
				' rebuilds it from scratch, so the last launcher clicked owns its contents.
				output.Write("<script language='JavaScript'>var spellBoot="""";function popUpCheckSpelling" & Me.ClientID & "(interfaceObjectName){")
				' Marks the checker as opened in the browser. The next postback then carries
				' 'true', and Validate skips the server-side check.
				output.WriteLine("if(document.getElementById('" & validationRun.ClientID & "'))document.getElementById('" & validationRun.ClientID & "').value='true';")
				output.Write("  spellBoot = ""<html>")
				' The closing script tag is split across a string join so the HTML parser does not
				' end the enclosing script block at the literal.
				If _subDomainOperation Then output.Write("<scr""+""ipt>document.domain='mimevex.com';</scr""+""ipt>")
				output.Write("<meta http-equiv='Content-Type' content='text/html; charset=utf-8'>"";")
				' spellBoot is a full HTML document whose body submits its form on load, posting
				' the text and settings to RapidSpellWebPage. Server values are fixed at render
				' time, and VB writes Booleans as True/False. textToCheck, InterfaceObject and
				' UseUpdate are filled in the browser at click time, with the text read through
				' eval of the interface object's getText().
				output.Write("  spellBoot += ""<body onLoad='document.forms[0].submit();'>" & _
					"<font face='arial, helvetica' size=2>" & _spellCheckText & "</font>" & _
					"<fo""+""rm accept-charset='UTF-8' action='" & Me.ResolveUrl(_rapidSpellWebPage) & "' method='post'>"";" & _
			"  spellBoot += ""<input type='hidden' name='textToCheck' value=\""""+escQuotes(escEntities(eval(interfaceObjectName+'.getText()')))+""\""" & _
					"><input type='hidden' name='InterfaceObject' value='""+interfaceObjectName+""'>" & _
					"<input type='hidden' name='mode' value='popup'>" & _
					"<input type='hidden' name='UserDictionaryFile' value='" & escText(_userDictionaryFile) & "'>" & _
					"<input type='hidden' name='DictFile' value='" & escText(_dictFile) & "'>" & _
					"<input type='hidden' name='SuggestionsMethod' value='" & _suggestionsMethod & "'>" & _
					"<input type='hidden' name='LanguageParser' value='" & _languageParser.ToString() & "'>" & _
					"<input type='hidden' name='SeparateHyphenWords' value='" & _separateHyphenWords & "'>" & _
					"<input type='hidden' name='V2Parser' value='" & _v2Parser & "'>" & _
					"<input type='hidden' name='SSLFriendlyPage' value='" & _sslFriendlyPage & "'>"";" & _
			" spellBoot += ""<input type='hidden' name='ShowFinishedMessage' value='" & _showFinishedMessage & _
					"'><input type='hidden' name='ShowNoErrorsMessage' value='" & _showNoErrorsMessage & _
					"'><input type='hidden' name='CreatePopUpWindow' value='" & _createPopUpWindow & _
					"'><input type='hidden' name='FinishClosesWindow' value='" & _finishClosesWindow & _
					"'><input type='hidden' name='WarnDuplicates' value='" & _warnDuplicates & _
					"'><input type='hidden' name='IgnoreWordsWithDigits' value='" & _ignoreWordsWithDigits & _
					"'><input type='hidden' name='IgnoreURLsAndEmailAddresses' value='" & _ignoreURLsAndEmailAddresses & _
				"'>"";" & _
			" spellBoot += ""<input type='hidden' name='SuggestSplitWords' value='" & _suggestSplitWords & _
					"'><input type='hidden' name='CheckCompoundWords' value='" & _checkCompoundWords & _
					"'><input type='hidden' name='CorrectionNotifyListener' value='" & _correctionNotifyListener & _
					"'><input type='hidden' name='Modal' value='" & _modal & _
					"'><input type='hidden' name='InformFinishListenerOfState' value='" & _informFinishListenerOfState & _
					"'><input type='hidden' name='PostBackOnFinish' value='" & _postBackOnFinish & _
					"'><input type='hidden' name='RswlClientID' value='" & ClientID & _
					"'><input type='hidden' name='AllowMixedCase' value='" & AllowMixedCase & _
					"'>"";" & _
			" spellBoot += ""<input type='hidden' name='IncludeUserDictionaryInSuggestions' value='" & _includeUserDictionaryInSuggestions & _
					"'><input type='hidden' name='LookIntoHyphenatedText' value='" & _lookIntoHyphenatedText & _
					"'><input type='hidden' name='FinishedListener' value='" & _finishedListener & _
					"'><input type='hidden' name='GuiLanguage' value='" & _guiLanguage.ToString() & _
					"'><input type='hidden' name='callBack' value='" & _callBack & _
					"'><input type='hidden' name='IgnoreXML' value='" & _ignoreXML & _
					"'><input type='hidden' name='IgnoreCapitalizedWords' value='" & _ignoreCapitalizedWords & _
					"'><input type='hidden' name='ConsiderationRange' value='" & _considerationRange & _
					"'><input type='hidden' name='UseUpdate' value='""+(typeof(rsw_mult_use_update)!='undefined'?rsw_mult_use_update:'')+""'>" & _
					"<input type='hidden' name='FieldDisplayText' value='" & _
						FieldDisplayText.Replace("'", "&#39;") & _
					"'><input type='hidden' name='EnableUndo' value='" & _enableUndo & _
				"'></fo""+""rm></body>"";")
				output.Write(" spellBoot += ""</html>"";")
				' The variable is true only when the User-Agent contains SAFARI (case-insensitive
				' through ToUpper). A missing page, request or header gives false.
				Dim mozillaBrowser As Boolean
				Try
					mozillaBrowser = Not (Page Is Nothing) AndAlso Not (Page.Request Is Nothing) AndAlso _
					 Not (Page.Request.Headers("User-Agent") Is Nothing) AndAlso _
					  Page.Request.Headers("User-Agent").ToUpper().IndexOf("SAFARI") > -1
				Catch
					' Any exception while reading the header falls back to false rather than
					' failing the render.
					mozillaBrowser = False
				End Try
				' Non-modal: open or reuse a window and write spellBoot into it. Modal: hand
				' [window, spellBoot] to showModalDialog through the helper page.
				If Not _modal Then
					Dim scWindow As String = "sc"
					' With SSLFriendly the new window starts on the SSL friendly page instead of
					' an empty URL.
					Dim windowURL As String = If(SSLFriendly, _sslFriendlyPage, "")
					' Sub-domain operation replaces any earlier choice with RSWbooter.html,
					' resolved relative to the current page.
					If _subDomainOperation Then windowURL = "RSWbooter.html"
					If _createPopUpWindow Then
						' The window name 'rspellwin' is fixed, so all launchers on a page reuse
						' the same window. left/top are written only for values >= 0. For example,
						' WindowX = -1 and WindowY = 50 yields only "top=50,", leaving horizontal
						' placement to the browser.
						output.Write(" var " & scWindow & " = window.open('" & windowURL & _
						"', 'rspellwin', 'resizable=yes,scrollbars=auto,dependent=yes,toolbar=no," & _
					 If(_windowX >= 0, "left=" & _windowX & ",", "") & _
					 If(_windowY >= 0, "top=" & _windowY & ",", "") & _
					"status=no,location=no,menubar=no,width=" & _windowWidth & ",height=" & _windowHeight & "');")
					Else
						' scWindow is emitted as a JavaScript identifier, so PopUpWindowName must
						' name a script variable holding an existing window. In multiple mode it
						' is RSMultipleID & "_PopUpWin".
						If Not scWindow Is Nothing Then scWindow = _popUpWindowName
					End If
					output.Write("if (!" & scWindow & "){alert('The spell checker popup has been blocked, most likely from a popup blocker.');}")
					' Under sub-domain operation nothing is written into the window from here; it
					' loads RSWbooter.html instead.
					If Not _subDomainOperation Then
						output.Write(" " & scWindow & ".focus(); ")
						' When the page defines a truthy rsw_mult_use_update, spellBoot goes into
						' the window's addWordFrame rather than the window itself. The Safari
						' helper page is used only when the User-Agent matched and RSMultipleID is
						' not Nothing; an empty string counts as set here.
						If Not mozillaBrowser OrElse RSMultipleID Is Nothing Then
							output.Write("if(typeof(rsw_mult_use_update)!='undefined' && rsw_mult_use_update)RS_writeDoc(" & scWindow & ".addWordFrame); " & _
						 " else RS_writeDoc(" & scWindow & "); ")
						Else
							output.Write(scWindow & ".location.href='" & Globals.resourceURL(Page, "RapidSpellSafariHelper.html") & "';")
						End If
					End If
				Else
				' The dialog is padded by 10px in height and 5px in width. With the defaults 400 x
				' 370 it opens at 410 x 375. dialogLeft/dialogTop are written only for values >=
				' 0.
				output.WriteLine("var pair = [this.window,spellBoot];showModalDialog(""" & _modalHelperURL & """,pair," & """" & _
					"dialogHeight: " & (_windowHeight + 10) & "px; " & _
					"dialogWidth: " & (_windowWidth + 5) & "px; " & _
					If(_windowX >= 0, "dialogLeft:" & _windowX & "; ", "") & _
					If(_windowY >= 0, "dialogTop:" & _windowY & "; ", "") & _
					"edge: Sunken; center: Yes; help: No; resizable: No; status: No;" & _
					""");")
				End If
				' Closes the popUpCheckSpelling function opened above.
				output.Write("}")

				' When the User-Agent matched SAFARI, the written form is also submitted
				' explicitly, in addition to the body onLoad submit.
				output.Write("function RS_writeDoc(toWindow){ toWindow.document.open(); " & _
					" toWindow.document.write(spellBoot); toWindow.document.close(); " & If(mozillaBrowser, "toWindow.document.forms[0].submit();", "") & _
					"}")

				' The interface class and the rsTCInt<suffix> instance go into the same script
				' block, which the click handler reaches through eval.
				writeJSInterface(output)

				' _rsPostBack<ClientID> posts back to this control; RaisePostBackEvent then raises
				' Finish. Only the popup branch writes it.
				If PostBackOnFinish Then
					output.Write("function _rsPostBack" & Me.ClientID & "(){" & Me.Page.GetPostBackEventReference(Me) & ";}")
				End If
				output.Write("</script>")
				' IsValid reflects Validate only if page validation already ran in this request;
				' otherwise it keeps its default of True and nothing launches. The fixed key means
				' at most one launcher per page registers an auto-launch.
				If AutoLaunchWhenTextInvalid AndAlso Validator AndAlso Not IsValid Then
					Page.RegisterStartupScript("RSWL_STARTER", "<script type='text/javascript'>" + js + "</script>")
				End If
			Else
				' TextComponentName must have the form "formName.fieldName"; the part before the
				' first dot becomes the form. For example, "form1.Body" gives document.form1.
				' Without a dot, IndexOf returns -1 and Substring throws; Nothing throws as well.
				js = "separateCheckSpelling(document." & _
					_textComponentName.Substring(0, _textComponentName.IndexOf("."c)) & ", 'rsTCInt" & uniqueJSInterfaceObjectSuffix & "')"
				output.Write("<script language='Javascript'>")
				' The host form itself is filled and submitted to RapidSpellWebPage, so the
				' browser leaves the current page. The function name carries no ClientID.
				output.Write("function separateCheckSpelling(" & _
				"thisForm, interfaceObjectName){ " & _
					" thisForm.textToCheck.value=eval(interfaceObjectName+'.getText()'); " & _
					"thisForm.mode.value='separate';  " & _
					"thisForm.callBack.value='" & _callBack & "';" & _
					"thisForm.action='" & Me.ResolveUrl(_rapidSpellWebPage) & "';" & _
					"thisForm.submit(); }")
				writeJSInterface(output)
				output.Write("</script>")
				' separateCheckSpelling addresses these fields as thisForm.textToCheck,
				' thisForm.callBack and thisForm.mode, so they must render inside that form under
				' those names.
				_textToCheckField.Name = "textToCheck"
				_textToCheckField.ID = "textToCheck"
				_textToCheckField.RenderControl(output)
				_callBackField.Name = "callBack"
				_callBackField.ID = "callBack"
				_callBackField.RenderControl(output)
				_modeField.Name = "mode"
				_modeField.ID = "mode"
				_modeField.RenderControl(output)
				' These settings are static hidden inputs inside the host form. They are posted
				' with every submit of that form, not only with the spell check.
				output.Write("<input type='hidden' name='UserDictionaryFile' value='" & escText(_userDictionaryFile) & "'>" & _
					"<input type='hidden' name='DictFile' value='" & escText(_dictFile) & "'>" & _
					"<input type='hidden' name='SuggestionsMethod' value='" & _suggestionsMethod & "'>" & _
					"<input type='hidden' name='LanguageParser' value='" & _languageParser.ToString() & "'>" & _
					"<input type='hidden' name='SuggestSplitWords' value='" & _suggestSplitWords & "'>" & _
					"<input type='hidden' name='CheckCompoundWords' value='" & _checkCompoundWords & "'>" & _
				"<input type='hidden' name='V2Parser' value='" & _v2Parser & "'>" & _
					"<input type='hidden' name='AllowMixedCase' value='" & AllowMixedCase & "'>" & _
				"<input type='hidden' name='LookIntoHyphenatedText' value='" & _lookIntoHyphenatedText & "'>" & _
					"<input type='hidden' name='IncludeUserDictionaryInSuggestions' value='" & _includeUserDictionaryInSuggestions & "'>" & _
				"<input type='hidden' name='SeparateHyphenWords' value='" & _separateHyphenWords & "'>" & _
					"<input type='hidden' name='GuiLanguage' value='" & _guiLanguage.ToString() & "'>")
				output.Write("<input type='hidden' name='InformFinishListenerOfState' value='" & _informFinishListenerOfState & "'>" & _
				"<input type='hidden' name='IgnoreWordsWithDigits' value='" & _ignoreWordsWithDigits & "'>" & _
					"<input type='hidden' name='SSLFriendlyPage' value='" & _sslFriendlyPage & "'>" & _
					"<input type='hidden' name='EnableUndo' value='" & _enableUndo & "'>" & _
					"<input type='hidden' name='IgnoreCapitalizedWords' value='" & _ignoreCapitalizedWords & "'>" & _
						"<input type='hidden' name='IgnoreXML' value='" & _ignoreXML & "'>" & _
					"<input type='hidden' name='ConsiderationRange' value='" & _considerationRange & "'>" & _
					"<input type='hidden' name='ShowFinishedMessage' value='" & _showFinishedMessage & "'>" & _
					"<input type='hidden' name='ShowNoErrorsMessage' value='" & _showNoErrorsMessage & "'>" & _
					"<input type='hidden' name='WarnDuplicates' value='" & _warnDuplicates & "'>" & _
					"<input type='hidden' name='IgnoreURLsAndEmailAddresses' value='" & _ignoreURLsAndEmailAddresses & "'>")
			End If

			' With ShowButton false the scripts above are still written, so an auto-launch or
			' other page script can still start the check.
			If ShowButton Then
				' Attributes.Add runs on every render, after js has been rebuilt for this request.
				_button.Attributes.Add("onClick", js)
				_button.RenderControl(output)
			End If
		End Sub

		''' <param name="t">The String to be escaped.</param>
		''' <returns>A String with slashes and double quotes escaped with backslashes.</returns>
		''' <summary>Escapes double quotes and slashes.</summary>
		Private Function escText(ByVal t As String) As String
			' Starting at -2 makes the first search begin at index 0. Each later search starts at
			' c + 2 to step past both the inserted backslash and the matched character. t must not
			' be Nothing.
			Dim c As Integer = -2
			' Backslashes are doubled before quotes are escaped, so the backslashes added in front
			' of quotes are not doubled again. Example: a\"b becomes a\\"b and then a\\\"b.
			c = t.IndexOf("\", c + 2)
			While c > -1
				t = t.Substring(0, c) & "\" & t.Substring(c)
				c = t.IndexOf("\", c + 2)
			End While
			' Reset so the quote pass also starts searching from index 0. An empty string passes
			' through both loops unchanged.
			c = -2
			c = t.IndexOf("""", c + 2)
			While c > -1
				t = t.Substring(0, c) & "\" & t.Substring(c)
				c = t.IndexOf("""", c + 2)
			End While
			Return t
		End Function

		''' <param name="e">Not used.</param>
		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not call this method.</summary>
		Protected Overrides Sub OnInit(ByVal e As EventArgs)
			' Registering in Page.Validators makes Page.Validate call Validate on this control.
			' The base OnInit runs first.
			MyBase.OnInit(e)
			If Not Page Is Nothing Then Page.Validators.Add(Me)
		End Sub

		''' <param name="e">Not used.</param>
		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not call this method.</summary>
		Protected Overrides Sub OnUnload(ByVal e As EventArgs)
			' Removal pairs with the registration in OnInit; the base OnUnload runs after it.
			If Not Page Is Nothing Then Page.Validators.Remove(Me)
			MyBase.OnUnload(e)
		End Sub

		''' <param name="output">[Internal use only] - Used to write the html output to.</param>
		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not call this method.</summary>
		Public Sub RenderForDesign(ByVal output As HtmlTextWriter)
			' Design-time preview only. Without a visible button, a small dashed box marks where
			' the control sits.
			If _showButton Then
				If _buttonImages(0) Is Nothing OrElse _buttonImages(0).Equals("") Then
					_button.RenderControl(output)
				Else
					output.Write("<a href=""#stayhere"" >" & _
						"<img border='0' src=""" & _buttonImages(0) & """ onMouseOver=""this.src=" & Me.ClientID & "Over.src"" onMouseOut=""this.src=" & Me.ClientID & "Out.src"" onMouseDown=""this.src=" & Me.ClientID & "Down.src"" onMouseUp=""this.src=" & Me.ClientID & "Over.src"">" & _
						"</a>")
				End If
			Else
				output.Write("<table border=0 style='border:1px dashed #aaaaaa;' cellpadding=01 cellspacing=0 height=8 width=8><tr><td><font face='arial' size=0 font color=#999999>RSWL</font></td></tr></table>")
			End If
			' The early exit means the RapidSpellWebPage warning appears only once
			' TextComponentName is set.
			If TextComponentName Is Nothing OrElse TextComponentName.Equals("") Then
				output.Write("<br><font face='arial' size=0 color=red>TextComponentName property should be set.</font>")
				Exit Sub
			End If

			If RapidSpellWebPage Is Nothing OrElse RapidSpellWebPage.Equals("") Then
				output.Write("<br><font face='arial' size=0 font color=red>RapidSpellWebPage property should be set.</font>")
			End If

		End Sub

		''' <summary>Performs validation.</summary>
		Public Overridable Sub Validate() Implements System.Web.UI.IValidator.Validate
			' Validate is called by Page.Validate through the registration in OnInit.
			If Validator Then
				' Only the exact string "false" runs the server check. Once the browser has set
				' the flag to 'true', validation passes without checking.
				If validationRun.Value = "false" Then
					' CheckTextBoxForErrors returns True when errors exist, hence the negation.
					IsValid = Not (CheckTextBoxForErrors())
				Else
					IsValid = True
				End If
			Else
				IsValid = True
			End If
		End Sub

		''' <summary>Performs the check performed automatically by RapidSpell Web (as a validation check).</summary>
		Public Overridable Function CheckTextBoxForErrors() As Boolean
			' Returns True when the text contains at least one spelling error. Each call builds a
			' fresh engine, so nothing carries over between requests.
			Dim spellWeb As New RapidSpellWeb
			Dim speller As ICheckerEngine = spellWeb.CheckerEngine
			speller.IgnoreXML = IgnoreXML
			speller.IgnoreWordsWithDigits = IgnoreWordsWithDigits
			' An empty or Nothing DictFile leaves the engine's own dictionary path in place.
			If Not (DictFile Is Nothing) AndAlso Not (DictFile = "") Then
				speller.DictFilePath = DictFile
			End If
			' An empty or Nothing UserDictionaryFile attaches no user dictionary.
			If Not (UserDictionaryFile Is Nothing) AndAlso Not (UserDictionaryFile = "") Then
				speller.SetUserDictionary(UserDictionaryFile)
			End If
			speller.AllowMixedCase = AllowMixedCase
			speller.SetIgnoreCapitalizedWords(IgnoreCapitalizedWords)
			speller.CheckCompoundWords = CheckCompoundWords
			speller.IgnoreURLsAndEmailAddresses = IgnoreURLsAndEmailAddresses
			speller.LanguageParser = LanguageParser
			speller.LookIntoHyphenatedText = LookIntoHyphenatedText
			speller.SetSeparateHyphenWords(_separateHyphenWords)
			speller.V2Parser = V2Parser
			speller.WarnDuplicates = WarnDuplicates

			' Here TextComponentName is treated as a server control ID in the launcher's own
			' naming container, unlike the "form.field" form used by the separate branch. The
			' launcher must have a Parent.
			Dim tb As Control = Me.Parent.FindControl(TextComponentName)
			' A missing control, or one that is not a TextBox, counts as "no errors", so
			' validation passes.
			If tb Is Nothing OrElse Not TypeOf tb Is TextBox Then
				Return False
			End If
			speller.Check(CType(tb, TextBox).Text)
			' Check scans the whole text; any first bad word means errors exist.
			Return Not (speller.NextBadWord() Is Nothing)
		End Function

		''' <param name="eventArgument">A String the postback argument.</param>
		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not call this method.</summary>
		Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
			' eventArgument is ignored; any postback targeting this control raises Finish.
			OnFinish(New EventArgs)
		End Sub

		Private validationRun As HtmlInputHidden = New HtmlInputHidden

		''' <param name="output">The html writer.</param>
		Private Sub writeJSInterface(ByVal output As HtmlTextWriter)
			' The factory resolves the text component relative to Parent.
			' uniqueJSInterfaceObjectSuffix must already be set, because the instance name is
			' built from it.
			Dim jsInterfaceFactory As New TextBoxHtmlInterfaceFactory(TextComponentInterface, TextComponentName, Parent)
			output.Write(jsInterfaceFactory.GetHtmlInterfaceClassDef)
			output.Write(jsInterfaceFactory.GetHtmlInterfaceObjectInstanceDef(uniqueJSInterfaceObjectSuffix))
		End Sub

		''' <summary>Whether to allow words spelt with mixed case, eg. MIxEd.</summary>
		<Category("Behavior"), _
		Description("Whether to allow words spelt with mixed case, eg. MIxEd.")> _
		Public Property AllowMixedCase() As Boolean
			Get
				Return _allowMixedCase
			End Get
			Set(ByVal Value As Boolean)
				_allowMixedCase = Value
			End Set
		End Property

		''' <summary>Whether to start the spell check automatically when Validator==true and text has errors.  See same in RapidSpellWebMultiple also.</summary>
		<Category("Validator"), _
		Description("Whether to start the spell check automatically when Validator==true and text has errors.  See same in RapidSpellWebMultiple also."), _
		NotifyParentProperty(True), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AutoLaunchWhenTextInvalid() As Boolean
			Get
				Return _autoLaunchWhenTextInvalid
			End Get
			Set(ByVal Value As Boolean)
				' In multiple mode, assigning the current value is accepted and any other value
				' throws. Declarative attributes that replay the forced value therefore still
				' load. The same rule guards CreatePopUpWindow, FinishedListener, PopUpWindowName,
				' PostBackOnFinish, ShowFinishedMessage and ShowNoErrorsMessage.
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _autoLaunchWhenTextInvalid <> Value Then _
					Throw New InvalidOperationException("Cannot change this property while in multiple mode, see property of same name in RapidSpellWebMultiple control.")
				Else
					_autoLaunchWhenTextInvalid = Value
				End If
			End Set
		End Property

		''' <summary>The check spelling button.</summary>
		<Category("Appearance"), PersistenceMode(PersistenceMode.InnerProperty), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True), Description("The check spelling button.")> _
		Public ReadOnly Property Button() As RSButton
			Get
				Return _button
			End Get
		End Property

		''' <summary>The URL of the image to be displayed moused down (ie. clicked).</summary>
		<Category("Appearance"), Description("The button image URL. This is for mouse down (click) and is optional."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property ButtonImageMouseDown() As String
			Get
				Return _button.ImageMouseDown
			End Get
			Set(ByVal Value As String)
				_button.ImageMouseDown = Value
			End Set
		End Property


		''' <summary>The URL of the image to be displayed un-moused.</summary>
		<Category("Appearance"), Description("The button image URL. This is for mouse out (ie. not mouse over) and is optional."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property ButtonImageMouseOut() As String
			Get
				Return _button.ImageMouseOut
			End Get
			Set(ByVal Value As String)
				_button.ImageMouseOut = Value
			End Set
		End Property


		''' <summary>The URL of the image to be displayed moused over.</summary>
		<Category("Appearance"), Description("The button image URL. This is for mouse over and is optional."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property ButtonImageMouseOver() As String
			Get
				Return _button.ImageMouseOver
			End Get
			Set(ByVal Value As String)
				_button.ImageMouseOver = Value
			End Set
		End Property

		''' <summary>[Optional] The callBack URL or text box name.  If Mode=='popup' then this should be set to the form element name in the main window, using Javascript notation, relative to the document, e.g; <em>myFormName.textAreaName</em>  If Mode=='separate' then this should be set to the URL of the page to send the form parameter 'CorrectedText' to, this can of course be the original page.</summary>
		<Category("Behavior"), Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("[Optional] The callBack URL or text box name.  If Mode=='popup' " & _
		"then this should be set to the form element name in the main window, using " & _
		"Javascript notation, relative to the document, e.g; myFormName.textAreaName " & _
		" If Mode=='separate' then this should be set to the URL of the page to send" & _
		" the form parameter 'CorrectedText' to, this can of course be the original" & _
		" page."), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property CallBack() As String
			Get
				Return _callBack
			End Get
			Set(ByVal Value As String)
				_callBack = Value
			End Set
		End Property


		''' <summary>Whether to check for compound words, setting this to true is essential for languages such as German which allow for compound words. Setting this to true will degrade lookup performance by a maximum of approx. 100[1-1/n] percent (where n is the number of letters in the word) for misspelt words.  There is no preformance degredation for correctly spelt words.  On average for texts with mostly correctly spelt words the performance degredation for the Check method is roughly 25%</summary>
		<Category("Behavior"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Whether to check for compound words, setting this to true is essential " & _
		"for languages such as German which allow for compound words. Setting " & _
		"this to true will degrade lookup performance by a maximum of " & _
		"approx. 100[1-1/n] percent (where n is the number of letters in " & _
		"the word) for misspelt words.  There is no preformance degredation " & _
		"for correctly spelt words.  On average for texts with mostly " & _
		"correctly spelt words the performance degredation for the Check " & _
		"method is roughly 25%"), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property CheckCompoundWords() As Boolean
			Get
				Return _checkCompoundWords
			End Get
			Set(ByVal Value As Boolean)
				_checkCompoundWords = Value
			End Set
		End Property

		''' <summary>The size factor for words to consider for suggestions, lower values are faster but consider less words for suggestions. Default is 80.  If w &lt;= 1 this method won't do anyting.</summary>
		<Category("Behavior"), Description("The size factor for words to consider for suggestions, " + _
		"lower values are faster but consider less words for suggestions. Default is 80.  " & _
		"If w <= 1 this method won't do anyting."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property ConsiderationRange() As Integer
			Get
				Return _considerationRange
			End Get
			Set(ByVal Value As Integer)
				_considerationRange = Value
			End Set
		End Property

		''' <summary>[PopUp only] The name of a Javascript function on this page which should be called {with the prototype funcName(int start, string oldword, string newword)} when a correction is made.</summary>
		<Category("Client Scripting"), _
		Description("[PopUp only] The name of a Javascript function on this " & _
		"page which should be called {with the prototype funcName(int start, string " & _
		"oldword, string newword)} when a correction is made."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property CorrectionNotifyListener() As String
			Get
				Return _correctionNotifyListener
			End Get
			Set(ByVal Value As String)
				_correctionNotifyListener = Value
			End Set
		End Property

		''' <summary>Whether this control should create a pop-up window for the spell checker. If this is set to false then PopUpWindowName must be specified.</summary>
		<Category("Client Scripting"), _
		Description("Whether this control should create a pop-up window for the " & _
		"spell checker. If this is set to false then PopUpWindowName must be specified."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property CreatePopUpWindow() As Boolean
			Get
				Return _createPopUpWindow
			End Get
			Set(ByVal Value As Boolean)
				' Locked in multiple mode, where RSMultipleID has forced it to False.
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _createPopUpWindow <> Value Then _
					Throw New InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_createPopUpWindow = Value
				End If
			End Set
		End Property

		''' <summary>(Optional) main dictionary (.dict) file on the server. This should be an absolute path.</summary>
		<Category("Behavior"), Bindable(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("(Optional) main dictionary (.dict) file on the server. This should be an absolute path."), _
		NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute)> _
		Public Property DictFile() As String
			Get
				Return _dictFile
			End Get
			Set(ByVal Value As String)
				_dictFile = Value
			End Set
		End Property

		''' <summary>Whether to provide 'undo' functionality to the user.</summary>
		<Category("Behavior"), _
		Description("Whether to provide 'undo' functionality to the user."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property EnableUndo() As Boolean
			Get
				Return _enableUndo
			End Get
			Set(ByVal Value As Boolean)
				_enableUndo = Value
			End Set
		End Property

		''' <summary>Do not use</summary>
		Public Overrides Property EnableViewState() As Boolean
			Get
				' Always reports False, whatever was assigned; the assigned value is still passed
				' to the base.
				Return False
			End Get
			Set(ByVal Value As Boolean)
				MyBase.EnableViewState = Value
			End Set
		End Property


		''' <summary>The error message to show the user when validation fails.</summary>
		<Category("Validator"), _
		Description("The error message to show the user when validation fails."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property ErrorMessage() As String Implements System.Web.UI.IValidator.ErrorMessage
			Get
				Return _validatorErrorMessage
			End Get
			Set(ByVal Value As String)
				_validatorErrorMessage = Value
			End Set
		End Property

		''' <summary>(Optional) The text to display in the spell checker to inform the user which text field is being checked.</summary>
		<Category("Appearance-Text"), _
		Description("(Optional) The text to display in the spell checker to inform " & _
		"the user which text field is being checked."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property FieldDisplayText() As String
			Get
				Return _fieldDisplayText
			End Get
			Set(ByVal Value As String)
				_fieldDisplayText = Value
			End Set
		End Property

		''' <summary>Whether to close the spell checker popup window when the 'Finish' button is clicked and CreatePopUpWindow==false.</summary>
		<Category("Behavior"), _
		Description("Whether to close the spell checker popup window when the " & _
		"'Finish' button is clicked and CreatePopUpWindow==false."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property FinishClosesWindow() As Boolean
			Get
				Return _finishClosesWindow
			End Get
			Set(ByVal Value As Boolean)
				_finishClosesWindow = Value
			End Set
		End Property

		''' <summary>[Optional] The name of a JavaScript function (without brackets) that should be called when pop up spell checking is finished.</summary>
		<Category("Client Scripting"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("[Optional] The name of a JavaScript function (without brackets) " & _
		"that should be called when pop up spell checking is finished."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property FinishedListener() As String
			Get
				Return _finishedListener
			End Get
			Set(ByVal Value As String)
				' Locked in multiple mode, where RSMultipleID has forced it to RSMultipleID &
				' "_NotifyDone".
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _finishedListener <> Value Then _
					Throw New System.InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_finishedListener = Value
				End If
			End Set
		End Property


		''' <summary>If set to true the finished listener will be called with one boolean argument (arg=true means spell check completed, false means cancelled).</summary>
		<Category("Client Scripting"), _
		Description("If set to true the finished listener will be called with " & _
		"one boolean argument (arg=true means spell check completed, false means " & _
		"cancelled)."), PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property FinishedListenerInformState() As Boolean
			Get
				Return _informFinishListenerOfState
			End Get
			Set(ByVal Value As Boolean)
				_informFinishListenerOfState = Value
			End Set
		End Property


		''' <summary>
		''' Overwrites both the button label and SpellCheckText. Setting GuiLanguage after
		''' SpellCheckText or the button's Value therefore discards those custom texts.
		''' </summary>
		Private Sub updateUIText()
			_button.Value = CultureText.Get("Check Spelling", _guiLanguage)
			_spellCheckText = CultureText.Get("Spell checking document...", _guiLanguage)
		End Sub

		''' <summary>The UI language.</summary>
		<Category("Appearance-Text"), PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True), Description("The UI language.")> _
		Public Property GuiLanguage() As LanguageType
			Get
				Return _guiLanguage
			End Get
			Set(ByVal Value As LanguageType)
				_guiLanguage = Value
				' The UI texts are refreshed on every assignment, even when the language is
				' unchanged.
				updateUIText()
			End Set
		End Property

		''' <summary>Whether to ignore words with capital letters. </summary>
		<Category("Behavior"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Whether to ignore words with capital letters. "), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property IgnoreCapitalizedWords() As Boolean
			Get
				Return _ignoreCapitalizedWords
			End Get
			Set(ByVal Value As Boolean)
				_ignoreCapitalizedWords = Value
			End Set
		End Property

		''' <summary>Whether to ignore URLs and email addresses (requires V2Parser=true).</summary>
		<Category("Behavior"), _
		Description("Whether to ignore URLs and email addresses (requires V2Parser=true).")> _
		Public Property IgnoreURLsAndEmailAddresses() As Boolean
			Get
				Return _ignoreURLsAndEmailAddresses
			End Get
			Set(ByVal Value As Boolean)
				_ignoreURLsAndEmailAddresses = Value
			End Set
		End Property


		''' <summary>Whether to ignore words with numbers in them (eg. A10 or 7-11).</summary>
		<Category("Behavior"), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		Description("Whether to ignore words with numbers in them (eg. A10 or 7-11)."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property IgnoreWordsWithDigits() As Boolean
			Get
				Return _ignoreWordsWithDigits
			End Get
			Set(ByVal Value As Boolean)
				_ignoreWordsWithDigits = Value
			End Set
		End Property

		''' <summary>Whether to ignore XML/HTML tags, false by default.</summary>
		<Category("Behavior"), _
		Description("Whether to ignore XML/HTML tags, false by default."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property IgnoreXML() As Boolean
			Get
				Return _ignoreXML
			End Get
			Set(ByVal Value As Boolean)
				_ignoreXML = Value
			End Set
		End Property

		''' <summary>Whether the user dictionary should be used in finding suggestions for misspelt words.</summary>
		<Category("Behavior"), _
		Description("Whether the user dictionary should be used in finding " & _
		"suggestions for misspelt words."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute)> _
		Public Property IncludeUserDictionaryInSuggestions() As Boolean
			Get
				Return _includeUserDictionaryInSuggestions
			End Get
			Set(ByVal Value As Boolean)
				_includeUserDictionaryInSuggestions = Value
			End Set
		End Property

		''' <summary>[Internal use only] - Normally not part of a public API but must be public to satisfy .NET framework and internal use. Do not set this value yourself - it gets set internally.</summary>
		<Browsable(False)> _
		Public Property IsValid() As Boolean Implements System.Web.UI.IValidator.IsValid
			Get
				Return _validatorIsValid
			End Get
			Set(ByVal Value As Boolean)
				_validatorIsValid = Value
			End Set
		End Property

		''' <summary>The language parser to use, this should match the language of the main dictionary where possible.</summary>
		<Category("Behavior"), _
		Description("The language parser to use, this should match the language " & _
		"of the main dictionary where possible."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property LanguageParser() As LanguageType
			Get
				Return _languageParser
			End Get
			Set(ByVal Value As LanguageType)
				_languageParser = Value
			End Set
		End Property

		''' <summary>Whether to 'look into' text with hyphens (-), if the word has hyphens in it and this is set true (default), then the text is only OK if all parts are spelt correctly.  Eg. 'fast-car' will be passed as OK, but 'farst-car' will not.</summary>
		<Category("Behavior"), DefaultValue(0), _
		Description("Whether to 'look into' text with hyphens (-), if the word has hyphens in it and this is set true (default), then the text is only OK if all parts are spelt correctly.  Eg. 'fast-car' will be passed as OK, but 'farst-car' will not."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property LookIntoHyphenatedText() As Boolean
			Get
				Return _lookIntoHyphenatedText
			End Get
			Set(ByVal Value As Boolean)
				_lookIntoHyphenatedText = Value
			End Set
		End Property

		''' <summary>Whether the popup will be modal.  RapidSpellModalHelper.html (in the demo folder) must be copied to the folder containing the page that uses this control.</summary>
		<Category("Behavior"), _
		Description("Whether the popup will be modal.  RapidSpellModalHelper.html " & _
		"(in the demo folder) must be copied to the folder containing the page " & _
		"that uses this control."), PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property Modal() As Boolean
			Get
				Return _modal
			End Get
			Set(ByVal Value As Boolean)
				_modal = Value
			End Set
		End Property


		''' <summary>The URL to the modal popup helper file (only has effect if Modal=true).</summary>
		<Category("External Files"), PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), NotifyParentProperty(True), _
		Description("The URL to the modal popup helper file (only has effect if " & _
		"Modal=true).")> _
		Public Property ModalHelperPage() As String
			Get
				Return _modalHelperURL
			End Get
			Set(ByVal Value As String)
				_modalHelperURL = Value
			End Set
		End Property

		''' <summary>The mode to use RapidSpell Web in, can be 'popup' or 'separate'.  popup - opens a new window with the URL in RapidSpellWebPage property, and sets the spell checker to popup mode. separate - opens a new page in the same window with the URL in RapidSpellWebPage property, and sets the spell checker to separate mode.</summary>
		<Category("Behavior"), _
		Description("The mode to use RapidSpell Web in, can be 'popup' or 'separate'." & _
					"  popup - opens a new window with the URL in RapidSpellWebPage property, and sets the spell checker to popup mode." & _
					" separate - opens a new page in the same window with the URL in RapidSpellWebPage property, and sets the spell checker to separate mode."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Mode() As String
			Get
				Return _mode
			End Get
			Set(ByVal Value As String)
				_mode = Value
			End Set
		End Property

		''' <summary>The name of an existing window to put the spell checker in (if CreatePopUpWindow=false).</summary>
		<Category("Client Scripting"), _
		Description("The name of an existing window to put the spell checker in " & _
		"(if CreatePopUpWindow=false)."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property PopUpWindowName() As String
			Get
				Return _popUpWindowName
			End Get
			Set(ByVal Value As String)
				' Locked in multiple mode, where RSMultipleID has forced it to RSMultipleID &
				' "_PopUpWin".
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _popUpWindowName <> Value Then _
					Throw New System.InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_popUpWindowName = Value
				End If
			End Set
		End Property

		''' <summary>Whether to post back to the server when the spell check finishes.</summary>
		<Category("Behavior"), _
		Description("Whether to post back to the server when the spell check finishes."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property PostBackOnFinish() As Boolean
			Get
				Return _postBackOnFinish
			End Get
			Set(ByVal Value As Boolean)
				' Locked in multiple mode, where RSMultipleID has forced it to False.
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _postBackOnFinish <> Value Then _
					Throw New System.InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_postBackOnFinish = Value
				End If
			End Set
		End Property

		''' <summary>The URL of the page holding the RapidSpellWeb control.</summary>
		<Category("Behavior"), _
		Description("The URL of the page holding the RapidSpellWeb control."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property RapidSpellWebPage() As String
			Get
				Return _rapidSpellWebPage
			End Get
			Set(ByVal Value As String)
				_rapidSpellWebPage = Value
			End Set
		End Property

		''' <summary>The ID of the RapidSpellWebMultiple control managing multi text box checking.</summary>
		<Category("Behavior"), _
		Description("The ID of the RapidSpellWebMultiple control managing multi" & _
		" text box checking."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), _
		NotifyParentProperty(True)> _
		Public Property RSMultipleID() As String
			Get
				Return _rsMultipleID
			End Get
			Set(ByVal Value As String)
				' Any non-Nothing value, including "", forces the multiple-mode settings below.
				' With "", the property locks do not apply, because they test for a non-empty ID.
				If Not (Value Is Nothing) Then
					' The fields are written directly, bypassing the setters' locks. For example,
					' "rsm1" gives PopUpWindowName "rsm1_PopUpWin" and FinishedListener
					' "rsm1_NotifyDone".
					_createPopUpWindow = False
					_popUpWindowName = Value & "_PopUpWin"
					_showFinishedMessage = False
					_showNoErrorsMessage = False
					_finishedListener = Value & "_NotifyDone"
					_informFinishListenerOfState = True
					_showButton = False
					_postBackOnFinish = False
					_autoLaunchWhenTextInvalid = False
				End If
				' Assigning Nothing later leaves the forced values in place; only the ID is
				' cleared.
				_rsMultipleID = Value
			End Set
		End Property


		''' <summary>Whether to treat hyphenated (-) words as separate words, default is false.  For eg. if this is true text like 'cheap-deals' will be treated as two words 'cheap' and 'deals', otherwise this will be treated as one word 'cheap-deals'.</summary>
		<Category("Behavior"), _
		Description("Whether to treat hyphenated (-) words as separate words, " & _
		"default is false.  " & _
		"For eg. if this is true text like 'cheap-deals' will be treated " & _
		"as two words 'cheap' and 'deals', otherwise this will be treated " & _
		"as one word 'cheap-deals'."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property SeparateHyphenWords() As Boolean
			Get
				Return _separateHyphenWords
			End Get
			Set(ByVal Value As Boolean)
				_separateHyphenWords = Value
			End Set
		End Property


		''' <summary>Whether to show the launcher button (set to false to hide button/images).  The client-side code will be written regardless.</summary>
		<Category("Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Whether to show the launcher button (set to false to hide button/images).  " + _
		"The client-side code will be written regardless."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property ShowButton() As Boolean
			Get
				Return _showButton
			End Get
			Set(ByVal Value As Boolean)
				' Hiding shrinks the control to 8 x 0. Showing it again does not restore the
				' earlier size.
				If Not Value Then
					Me.Width = 8
					Me.Height = 0
				End If
				_showButton = Value
			End Set
		End Property


		''' <summary>Whether to show the popup dialog at the end of the spell check.</summary>
		<Category("Behavior"), _
		Description("Whether to show the popup dialog at the end of the spell check."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property ShowFinishedMessage() As Boolean
			Get
				Return _showFinishedMessage
			End Get
			Set(ByVal Value As Boolean)
				' Locked in multiple mode, where RSMultipleID has forced it to False.
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _showFinishedMessage <> Value Then _
				   Throw New System.InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_showFinishedMessage = Value
				End If
			End Set
		End Property


		''' <summary>Whether to show the popup dialog stating there were no spelling errors.</summary>
		<Category("Behavior"), _
		Description("Whether to show the popup dialog stating there were no " & _
		"spelling errors."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property ShowNoErrorsMessage() As Boolean
			Get
				Return _showNoErrorsMessage
			End Get
			Set(ByVal Value As Boolean)
				' Locked in multiple mode, where RSMultipleID has forced it to False.
				If Not (RSMultipleID Is Nothing) AndAlso Not (RSMultipleID = "") Then
					If _showNoErrorsMessage <> Value Then _
				   Throw New System.InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
				Else
					_showNoErrorsMessage = Value
				End If
			End Set
		End Property


		''' <summary>The text displayed when the pop up is first opened.</summary>
		<Category("Appearance-Text"), _
		Description("The text displayed when the pop up is first opened."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property SpellCheckText() As String
			Get
				Return _spellCheckText
			End Get
			Set(ByVal Value As String)
				_spellCheckText = Value
			End Set
		End Property

		''' <summary>Whether to run in SSL friendly mode, setting this to true prevents 'leaving secure site' warning messages in IE.  Requires a file called 'blank.html' in the same folder as this page - To change the location of blank.html, set SSLFriendlyPage.  </summary>
		<Category("Behavior"), Browsable(True), _
		Description("Whether to run in SSL friendly mode, setting this to " & _
		"true prevents 'leaving secure site' warning messages in IE.  Requires a " & _
		"file called 'blank.html' in the same folder as this page - To change the " & _
		"location of blank.html, set SSLFriendlyPage.  "), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property SSLFriendly() As Boolean
			Get
				Return _sslFriendly
			End Get
			Set(ByVal Value As Boolean)
				_sslFriendly = Value
			End Set
		End Property

		''' <summary>The URL of the file to set in Iframes, this avoids SSL warnings.</summary>
		<Category("External Files"), _
		Description("The URL of the file to set in Iframes, this avoids SSL warnings."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property SSLFriendlyPage() As String
			Get
				Return _sslFriendlyPage
			End Get
			Set(ByVal Value As String)
				_sslFriendlyPage = Value
			End Set
		End Property

		''' <summary>Suggestions method to use.  Either PHONETIC_SUGGESTIONS or HASHING_SUGGESTIONS.</summary>
		<Category("Behavior"), _
		Description("Suggestions method to use.  Either PHONETIC_SUGGESTIONS " & _
		"or HASHING_SUGGESTIONS."), PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property SuggestionsMethod() As String
			Get
				Return _suggestionsMethod
			End Get
			Set(ByVal Value As String)
				_suggestionsMethod = Value
			End Set
		End Property

		''' <summary>Whether to look for connected words in suggestions. Eg.myhouse -> my house. Note; ths has a slight performance penalty.</summary>
		<Category("Behavior"), _
		Description("Whether to look for connected words in suggestions. " & _
		"Eg.myhouse -> my house. Note; ths has a slight performance penalty."), _
		PersistenceMode(PersistenceMode.Attribute), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		NotifyParentProperty(True)> _
		Public Property SuggestSplitWords() As Boolean
			Get
				Return _suggestSplitWords
			End Get
			Set(ByVal Value As Boolean)
				_suggestSplitWords = Value
			End Set
		End Property

		''' <summary>The tab order of the control.</summary>
		<Category("Behavior"), Description("The tab order of the control."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Overrides Property TabIndex() As Short
			Get
				Return _tabIndex
			End Get
			Set(ByVal Value As Short)
				' The value is kept locally and forwarded to the button, so the button is what
				' receives tab focus; the base TabIndex is not set.
				_tabIndex = Value
				_button.TabIndex = Value
			End Set
		End Property

		''' <summary>Controls the javascript interface to be used.  Use 'Standard' for regular HTML text boxes (input type=text and textarea).  Use 'RichTextBox' for RichTextBox.com text boxes.  Use 'Custom' if you want to define your own interface.</summary>
		<Category("Behavior"), DefaultValue(0), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Use 'Standard' for regular HTML text boxes (input type='text' and textarea)." & _
		" Use 'RichTextBox' for RichTextBox.com text boxes. Use 'Custom' to define your" & _
		" own interface."), _
		PersistenceMode(PersistenceMode.Attribute)> _
		Public Property TextComponentInterface() As TextComponentInterfaceType
			Get
				Return _textComponentInterface
			End Get
			Set(ByVal Value As TextComponentInterfaceType)
				_textComponentInterface = Value
			End Set
		End Property


		''' <summary>The ID of the text box Control to be checked on the form.  There are multiple ways to set this property, see API docs for more.</summary>
		<Category("Behavior"), Bindable(True), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("The ID of the text box Control to be checked on the form.  " & _
		"There are multiple ways to set this property, see API docs for more."), _
		PersistenceMode(PersistenceMode.Attribute)> _
		Public Property TextComponentName() As String
			Get
				Return _textComponentName
			End Get
			Set(ByVal Value As String)
				_textComponentName = Value
			End Set
		End Property

		''' <summary>The user dictionary file on the server for the user. This should be an absolute path.</summary>
		<Category("Behavior"), Bindable(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("The user dictionary file on the server for the user. This " & _
		"should be an absolute path."), NotifyParentProperty(True), _
		PersistenceMode(PersistenceMode.Attribute)> _
		Public Property UserDictionaryFile() As String
			Get
				Return _userDictionaryFile
			End Get
			Set(ByVal Value As String)
				_userDictionaryFile = Value
			End Set
		End Property

		''' <summary>Whether to use parser version 2 - Set to false for backwards (pre v3.4) compatibility.  This causes approx. 10-20% speed reduction for spelling error identification.</summary>
		<Category("Behavior"), _
		Description("Whether to use parser version 2 - Set to false for backwards " & _
		"(pre v3.4) compatibility.  This causes approx. 10-20% speed reduction for " & _
		"spelling error identification.")> _
		Public Property V2Parser() As Boolean
			Get
				Return _v2Parser
			End Get
			Set(ByVal Value As Boolean)
				_v2Parser = Value
			End Set
		End Property

		''' <summary>Whether to work as a validator.</summary>
		<Category("Validator"), _
		Description("Whether to work as a validator."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property Validator() As Boolean
			Get
				Return _validator
			End Get
			Set(ByVal Value As Boolean)
				_validator = Value
			End Set
		End Property

		''' <summary>Whether to show duplicate words as errors (eg. 'this is is an error').</summary>
		<Category("Behavior"), Description("Whether to show duplicate words as errors (eg. 'this is is an error')."), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WarnDuplicates() As Boolean
			Get
				Return _warnDuplicates
			End Get
			Set(ByVal Value As Boolean)
				_warnDuplicates = Value
			End Set
		End Property

		''' <summary>Sets the window height (in pixels), when used in Mode=popup.</summary>
		<Category("Layout"), _
		Description("Sets the window height (in pixels), when used in Mode=popup."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowHeight() As Integer
			Get
				Return _windowHeight
			End Get
			Set(ByVal Value As Integer)
				_windowHeight = Value
			End Set
		End Property

		''' <summary>Sets the window width (in pixels), when used in Mode=popup.</summary>
		<Category("Layout"), Description("Sets the window width (in pixels), when used in Mode=popup."), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowWidth() As Integer
			Get
				Return _windowWidth
			End Get
			Set(ByVal Value As Integer)
				_windowWidth = Value
			End Set
		End Property

		''' <summary>Sets the window X position (in pixels), when used in Mode=popup.</summary>
		<Category("Layout"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Sets the window X position (in pixels), when used in Mode=popup."), _
		PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
		Public Property WindowX() As Integer
			Get
				Return _windowX
			End Get
			Set(ByVal Value As Integer)
				_windowX = Value
			End Set
		End Property

		''' <summary>Sets the window Y position (in pixels), when used in Mode=popup.</summary>
		<Category("Layout"), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Description("Sets the window Y position (in pixels), when used in Mode=popup.")> _
		Public Property WindowY() As Integer
			Get
				Return _windowY
			End Get
			Set(ByVal Value As Integer)
				_windowY = Value
			End Set
		End Property

		''' <summary>
		''' Defaults: the window is 370 wide and 400 high at (100, 100), and the mode is popup.
		''' Validation passes until Validate says otherwise.
		''' </summary>
		Private _validatorErrorMessage As String = "There are spelling errors and spell check hasn't been performed.", _
		  _validatorIsValid As Boolean = True, _validator As Boolean = False, _
			 _windowHeight As Integer = 400, _
			 _windowWidth As Integer = 370, _
			 _windowX As Integer = 100, _
			 _windowY As Integer = 100, _
			 _mode As String = "popup", _
			 _callBack As String = Nothing, _
			 _textComponentName As String = Nothing, _
			 _spellCheckText As String = "Spell checking document...", _button As RSButton = New RSButton("button")
		''' <summary>
		''' _rapidSpellWebPage starts empty; ResolveUrl then yields an empty action, and
		''' RenderForDesign warns about it.
		''' </summary>
		Private _rapidSpellWebPage As String = "", _
				 _buttonImages(2) As String, _fieldDisplayText As String = "", _modal As Boolean = False
		Private _finishedListener As String = ""
		Private _showFinishedMessage As Boolean = True
		Private _showNoErrorsMessage As Boolean = True, _rsMultipleID As String = Nothing
		''' <summary>
		''' Filled with ClientID at the start of each render.
		''' </summary>
		Private uniqueJSInterfaceObjectSuffix As String = ""
		Private _finishClosesWindow As Boolean = True, _informFinishListenerOfState As Boolean = True
		Private _popUpWindowName As String = Nothing
		Private _createPopUpWindow As Boolean = True
		Private _showButton As Boolean = True
		Private _postBackOnFinish As Boolean = False
		Private _warnDuplicates As Boolean = True
		Private _ignoreURLsAndEmailAddresses As Boolean = True
		Private _ignoreWordsWithDigits As Boolean = True
		Private _suggestSplitWords As Boolean = True
		Private _enableUndo As Boolean = True
		Private _checkCompoundWords As Boolean = False
		Private _allowMixedCase As Boolean = False
		Private _v2Parser As Boolean = True
		Private _lookIntoHyphenatedText As Boolean = True
		Private _languageParser As LanguageType = LanguageType.ENGLISH
		Private _guiLanguage As LanguageType = LanguageType.ENGLISH
		Private _includeUserDictionaryInSuggestions As Boolean = False
		Private _suggestionsMethod As String = "HASHING_SUGGESTIONS"
		Private _correctionNotifyListener As String = Nothing
		Private _ignoreCapitalizedWords As Boolean = False
		Private _ignoreXML As Boolean = False
		''' <summary>
		''' -1 is posted unchanged as ConsiderationRange.
		''' </summary>
		Private _considerationRange As Integer = -1
		Private _tabIndex As Short = 0
		Private _textComponentInterface As TextComponentInterfaceType
		Private _licenseKey As String
		Private _userDictionaryFile As String = "", _dictFile As String = "", _
			_sslFriendly As Boolean = False, _callBackField As HtmlInputHidden = New HtmlInputHidden, _
		  _documentDomain As String = Nothing, _subDomainOperation As Boolean = False
		Private _textToCheckField As HtmlInputHidden = New HtmlInputHidden
		''' <summary>
		''' _sslFriendlyPage starts as Nothing and is filled on first render with the resolved
		''' blank.html URL.
		''' </summary>
		Private _modeField As HtmlInputHidden = New HtmlInputHidden, _sslFriendlyPage As String
		''' <summary>
		''' _modalHelperURL starts as Nothing and is filled on first render with the resolved
		''' RapidSpellModalHelper.html URL.
		''' </summary>
		Private _autoLaunchWhenTextInvalid As Boolean = False, _modalHelperURL As String
	End Class
End Namespace
