Option Explicit On 

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Strings


Namespace RapidSpell
    ''' <summary>
    ''' This class represents the main interface of the RapidSpell HTML logic.
    ''' </summary>
    <System.Drawing.ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.RapidSpellWeb.bmp")> _
    <Designer(GetType(RapidSpellWebDesigner))> _
    <ParseChildren(True)> _
    <PersistChildren(False)> _
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
        Public Class RapidSpellWeb
        Inherits System.Web.UI.WebControls.WebControl
        Implements INamingContainer

        ''' <summary>
        ''' Set from the "UseUpdate" request value. When true, DoRender replaces the generated main
        ''' script with a refresh function that hands the results to the parent frame, and it writes
        ''' none of the dialog markup or form.
        ''' </summary>
        Private useUpdate As Boolean = False
        ''' <summary>
        ''' All seven buttons are built with the same "button" argument. The constructor then gives
        ''' each one its caption, font, width, name, id and onclick handler.
        ''' </summary>
        Private _ignoreAllButton As New RSButton("button")
        Private _ignoreButton As New RSButton("button")
        Private _changeButton As New RSButton("button")
        Private _changeAllButton As New RSButton("button")
        Private _finishButton As New RSButton("button")
        Private _addButton As New RSButton("button")
        Private _undoButton As New RSButton("button")
        ''' <summary>
        ''' Starts with an empty Layout. While Layout.Html is empty, both render paths draw the
        ''' built-in table. Otherwise they walk Layout.HtmlArray and swap placeholder tags for
        ''' controls.
        ''' </summary>
        Private _layout As New Layout()
        ''' <summary>
        ''' Overwritten with a fresh PreviewPaneStyle in the constructor. Its Width and Height size
        ''' the preview iframe, and in design view they size the sample table.
        ''' </summary>
        Private _previewPaneStyle As PreviewPaneStyle = Nothing
        Private _changeToLabel As New RSLabel()
        Private _suggestionsLabel As New RSLabel()
        Private _fieldDisplayTextLabel As New RSLabel()
        Private _suggestionsBox As New RSSelect()
        ''' <summary>
        ''' When not Nothing, DoRender writes a script that sets document.domain to this value right
        ''' after the main script.
        ''' </summary>
        Private _documentDomain As String = Nothing
        ''' <summary>
        ''' Passed to the JavaScript generators. When true, it also makes every iframe load
        ''' RSWifboot.html instead of the SSL-friendly page.
        ''' </summary>
        Private subDomainOperation As Boolean = False
        ''' <summary>
        ''' Passed unchanged to the RapidSpellChecker constructor when CheckerEngine has to create
        ''' its default engine.
        ''' </summary>
        Private lk As String = "qq98________"
        ''' <summary>
        ''' Holds exactly one element, the localized "Remove duplicate word" text. updateUIText
        ''' refills it, and DoRender reuses it as the whole suggestion list for every word flagged
        ''' as a duplicate.
        ''' </summary>
        Private removeDuplicateWordSuggestion As New System.Collections.ArrayList(1)
        ''' <summary>
        ''' Read from the "mode" form field, with "separate" used when absent. "separate" makes the
        ''' generated form post to callBack, and "popup" (in any case) hands interfaceObject to the
        ''' finish script.
        ''' </summary>
        Private mode As String = Nothing
        ''' <summary>
        ''' Read from the "callBack" form field, or "" when absent. It is used as the form action in
        ''' separate mode and passed into the global variables script.
        ''' </summary>
        Private callBack As String = Nothing
        ''' <summary>
        ''' Replaced only by a posted value that passes isJsIdentifier, because it is written
        ''' unquoted into generated script. The same holds for rswlClientID and interfaceObject.
        ''' </summary>
        Private finishedListener As String = ""
        Private rswlClientID As String = ""
        Private postBackOnFinish As Boolean = False
        Private userDictionaryFile As String = Nothing
        ''' <summary>
        ''' Overwritten by the posted "SuggestionsMethod". Any value other than exactly
        ''' "PHONETIC_SUGGESTIONS", including a missing one, selects hashing suggestions on the
        ''' engine.
        ''' </summary>
        Private suggestionsMethod As String = "HASHING_SUGGESTIONS"
        Private dictFile As String = Nothing
        Private includeUserDictionaryInSuggestions As Boolean = False
        Private ignoreCapitalizedWords As Boolean = False
        Private ignoreWordsWithDigits As Boolean = False
        Private ignoreXML As Boolean = False
        Private lookIntoHyphenatedText As Boolean = True
        ''' <summary>
        ''' -1 means "leave the engine's setting alone". Only values greater than 1 are passed to
        ''' SetConsiderationRange.
        ''' </summary>
        Private considerationRange As Integer = -1
        Private separateHyphenWords As Boolean = False
        Private _sslFriendly As Boolean = False
        ''' <summary>
        ''' Default name of the opener's interface object. The refresh script writes it after
        ''' openerWindow, e.g. "parent.window.opener.notSpecified".
        ''' </summary>
        Private interfaceObject As String = "notSpecified"
        Private showFinishedMessage As Boolean = True
        Private showNoErrorsMessage As Boolean = True
        Private checkCompoundWords As Boolean = False
        Private suggestSplitWords As Boolean = True
        Private finishClosesWindow As Boolean = True
        Private informFinishListenerOfState As Boolean = False
        Private warnDuplicates As Boolean = True
        Private ignoreURLsAndEmailAddresses As Boolean = True
        Private v2Parser As Boolean = True
        Private allowMixedCase As Boolean = False
        Private _hideUserDictionaryErrors As Boolean = False
        Private _cacheDictionary As Boolean = False
        Private _scriptFilterLevel As Integer = 15 'Whether to filter scripting from text (value between 0 and 15)
        Private _finishedText As String = "The Spelling Check Is Complete."
        Private _noErrorsText As String = "No Spelling Errors In Text."
        Private _userDictionary As UserDictionary = Nothing
        ''' <summary>
        ''' Backing field for CheckerEngine. It stays Nothing until the getter first needs an engine
        ''' or a caller assigns one.
        ''' </summary>
        Private _rapidSpellChecker As ICheckerEngine = Nothing
        ''' <summary>
        ''' Taken from the form without validation. updateUIText only uses it after isJsIdentifier
        ''' accepts it.
        ''' </summary>
        Private correctionNotifyListener As String = Nothing
        ''' <summary>
        ''' Set together with _cssLink by the PreviewPaneCSSLinkURL setter. _cssLink holds the
        ''' finished link tag that updateUIText passes into the main script.
        ''' </summary>
        Private _cssLinkURL As String = ""
        Private _cssLink As String = ""
        Private createdPopUpWindow As Boolean = True
        Private _enableUndo As Boolean = False
        ''' <summary>
        ''' When the posted "Modal" flag is true, openerWindow becomes "parent.o". Every generated
        ''' reference to the opening window then goes through the parent frame.
        ''' </summary>
        Private modal As Boolean = False
        Private openerWindow As String = "window.opener"
        Private guiLanguage As LanguageType = LanguageType.ENGLISH
        Private languageParser As LanguageType = LanguageType.ENGLISH
        ''' <summary>
        ''' Built in two steps. updateUIText assigns the main body script, and DoRender then either
        ''' appends the finish function or, in update mode, replaces it with the refresh function.
        ''' </summary>
        Private javascript As String = ""
        Private _changeToBox As RSText
        ''' <summary>
        ''' Empty until DoRender fills it. The blank.html resource URL is the default, and a
        ''' non-empty posted "SSLFriendlyPage" overrides it.
        ''' </summary>
        Private sslFriendlyPage As String
        ''' <summary>
        ''' The text being checked, after the Safari line-feed removal and the optional entity
        ''' conversion. The same string goes to the engine and into the client "text" variable, so
        ''' bad-word positions line up with it.
        ''' </summary>
        Private text As String
        ''' <summary>
        ''' Record whether the posted text contained line feeds and carriage returns. updateUIText
        ''' passes them into the main script, so they must be set before it runs.
        ''' </summary>
        Private useBackSlashN As Boolean
        Private useBackSlashR As Boolean

        ''' <summary>
        ''' Sets the default English captions, fonts, widths, ids and client handlers. updateUIText
        ''' later uses these captions as lookup keys for translation.
        ''' </summary>
        Public Sub New()
            _changeToLabel.Text = "Change To:"
            _suggestionsLabel.Text = "Suggestions:"
            _fieldDisplayTextLabel.Text = ""
            _fieldDisplayTextLabel.ID = "fdtl"

            _addButton.Value = "Add"
            _ignoreButton.Value = "Ignore"
            _ignoreAllButton.Value = "Ignore All"
            _changeButton.Value = "Change"
            _changeAllButton.Value = "Change All"
            _finishButton.Value = "Finish"
            _undoButton.Value = "Undo"

            ' The field initializer already assigned Nothing, so the preview style object exists
            ' only from this point on.
            _previewPaneStyle = New PreviewPaneStyle

            ' 16 is the box's Size and 200 pixels its width. The suggestions list below gets the
            ' same font and width, so the two line up in the default layout.
            _changeToBox = New RSText
            _changeToBox.Size = 16
            _changeToBox.Font.Names = New String() {"sans-serif, arial, helvetica"}
            _changeToBox.Font.Size = New FontUnit(New Unit(10, System.Web.UI.WebControls.UnitType.Point))
            _changeToBox.Width = New Unit(200, System.Web.UI.WebControls.UnitType.Pixel)
            _suggestionsBox.Font.Names = New String() {"sans-serif, arial, helvetica"}
            _suggestionsBox.Font.Size = New FontUnit(New Unit(10, System.Web.UI.WebControls.UnitType.Point))
            _suggestionsBox.Width = New Unit(200, System.Web.UI.WebControls.UnitType.Pixel)

            _ignoreButton.Font.Names = New String() {"sans-serif, arial, helvetica"}
            _ignoreButton.Font.Size = New FontUnit(New Unit(9, System.Web.UI.WebControls.UnitType.Point))
            _ignoreButton.Width = New Unit(100, System.Web.UI.WebControls.UnitType.Pixel)

            ' The other buttons copy the ignore button's font and width as set just above. Later
            ' changes to the ignore button made through its property do not carry over to them.
            _ignoreAllButton.Font.Names = _ignoreButton.Font.Names
            _ignoreAllButton.Font.Size = _ignoreButton.Font.Size
            _ignoreAllButton.Width = _ignoreButton.Width

            _changeButton.Font.Names = _ignoreButton.Font.Names
            _changeButton.Font.Size = _ignoreButton.Font.Size
            _changeButton.Width = _ignoreButton.Width

            _changeAllButton.Font.Names = _ignoreButton.Font.Names
            _changeAllButton.Font.Size = _ignoreButton.Font.Size
            _changeAllButton.Width = _ignoreButton.Width

            _finishButton.Font.Names = _ignoreButton.Font.Names
            _finishButton.Font.Size = _ignoreButton.Font.Size
            _finishButton.Width = _ignoreButton.Width

            _addButton.Font.Names = _ignoreButton.Font.Names
            _addButton.Font.Size = _ignoreButton.Font.Size
            _addButton.Width = _ignoreButton.Width

            _undoButton.Font.Names = _ignoreButton.Font.Names
            _undoButton.Font.Size = _ignoreButton.Font.Size
            _undoButton.Width = _ignoreButton.Width

            ' The name "word" matters: the correction-notify script built in updateUIText reads
            ' document.forms[0].word.value.
            _changeToBox.Name = "word"
            _changeToBox.ID = "word"
            _suggestionsBox.Name = "suggestions"
            _suggestionsBox.ID = "suggestions"
            ' Six visible rows with single selection. Changing the selection calls
            ' changeSuggestions() and double-clicking calls change(), both client functions in the
            ' emitted script.
            _suggestionsBox.Size = 6
            _suggestionsBox.Multiple = False
            _suggestionsBox.Attributes.Add("onChange", "changeSuggestions()")
            _suggestionsBox.Attributes.Add("onDblClick", "change()")

            _changeToLabel.Font.Name = "sans-serif, Arial, Helvetica"
            _changeToLabel.Font.Size = New FontUnit(New Unit(10, System.Web.UI.WebControls.UnitType.Point))
            _suggestionsLabel.Font.Name = "sans-serif, Arial, Helvetica"
            _suggestionsLabel.Font.Size = New FontUnit(New Unit(10, System.Web.UI.WebControls.UnitType.Point))
            _fieldDisplayTextLabel.Font.Name = "sans-serif, Arial, Helvetica"
            _fieldDisplayTextLabel.Font.Size = New FontUnit(New Unit(10, System.Web.UI.WebControls.UnitType.Point))

            ' The onclick handlers name functions expected in the generated client script, so
            ' renaming one here needs a matching change there.
            _addButton.Attributes.Add("onclick", "addCurrent()")
            _addButton.Name = "addButton"
            _addButton.ID = "addButton"
            _ignoreButton.Attributes.Add("onclick", "ignoreCurrent()")
            _ignoreButton.Name = "ignoreButton"
            _ignoreButton.ID = "ignoreButton"

            _ignoreAllButton.Attributes.Add("onclick", "ignoreAll()")
            _ignoreAllButton.Name = "ignoreAllButton"
            _ignoreAllButton.ID = "ignoreAllButton"

            _changeButton.Attributes.Add("onclick", "change()")
            _changeButton.Name = "changeButton"
            _changeButton.ID = "changeButton"

            _changeAllButton.Attributes.Add("onclick", "changeAll()")
            _changeAllButton.Name = "changeAllButton"
            _changeAllButton.ID = "changeAllButton"

            ' The finish button is given the name and id "cancelButton", not "finishButton".
            _finishButton.Attributes.Add("onclick", "finish(true)")
            _finishButton.Name = "cancelButton"
            _finishButton.ID = "cancelButton"
            _undoButton.Attributes.Add("onclick", "undoChange()")
            _undoButton.Name = "undoButton"
            _undoButton.ID = "undoButton"
            ' Default size of 330 by 170. The default layout writes these values as the outer and
            ' inner table dimensions.
            Me.Width = 330
            Me.Height = 170
        End Sub

        ''' <summary>
        ''' Does all the server work for one request. A request whose fMessage is "addWord" adds one
        ''' word to the user dictionary and writes only an inform script. Any other request reads
        ''' its options from the posted form, configures the engine, checks the text, and writes the
        ''' text and bad-word arrays as script, followed by the dialog markup unless update mode is
        ''' on.
        ''' </summary>
        Private Sub DoRender(ByVal output As HtmlTextWriter)
            ' Uses Or, so both sides are evaluated. A Nothing string equals "" under VB
            ' comparison, so the default blank.html URL is applied when the field is unset or
            ' empty.
            If (sslFriendlyPage Is Nothing Or sslFriendlyPage = "") Then
                sslFriendlyPage = Globals.resourceURL(Me.Page, "blank.html")
            End If
            ' Like the other option flags, the field changes only when the value is posted, and
            ' only a case-insensitive "true" makes it True.
            If (Not (Me.Page.Request.Form.Get("IncludeUserDictionaryInSuggestions") Is Nothing)) Then
                Me.includeUserDictionaryInSuggestions = (Me.Page.Request.Form.Get("IncludeUserDictionaryInSuggestions").ToLower.Equals("true"))

            End If
            'have to set this always because it's a static variable
            CheckerEngine.SetIncludeUserDictionaryInSuggestions(Me.includeUserDictionaryInSuggestions)


            ' Only a RapidSpellChecker has ShareDictionary. An engine of another type assigned
            ' through CheckerEngine ignores CacheDictionary.
            If TypeOf CheckerEngine Is RapidSpellChecker Then CType(CheckerEngine, RapidSpellChecker).ShareDictionary = _cacheDictionary

            'Plays with the add user dictionary in the RapidSpellWebLite
            If (Not (Me.Page.Request.Params("fMessage") Is Nothing)) AndAlso (Me.Page.Request.Params("fMessage").Equals("addWord")) Then
                ' Any failure in the add-word path, including an unknown GuiLanguage name, is
                ' caught below and reported as a user dictionary error unless
                ' HideUserDictionaryErrors is set.
                Try
                    ' Uses Request.Params, not Form, so a query-string value is accepted here.
                    If (Not (Me.Page.Request.Params("GuiLanguage") Is Nothing)) AndAlso (Not (Me.Page.Request.Params("GuiLanguage").Equals(""))) Then
                        ' Enum.Parse matches the name case-sensitively and throws on an unknown
                        ' name. The Object result is converted to LanguageType by the assignment.
                        Me.guiLanguage = System.Enum.Parse(LanguageType.ENGLISH.GetType, Me.Page.Request.Params("GuiLanguage"))
                        ' Runs so that the add button caption passed to the inform script below is
                        ' translated.
                        Me.updateUIText()
                    End If
                    ' Nothing is normalized to "", so the Equals test below cannot fail on a
                    ' missing value.
                    Me.userDictionaryFile = Me.Page.Request.Params("UserDictionaryFile")
                    If (Me.userDictionaryFile Is Nothing) Then
                        Me.userDictionaryFile = ""
                    End If
                    'be sure to set the userDictionary file on the checkerEngine even though its being set on the control
                    'because the controls are using two different instances of checkerEngine
                    If Not Me._userDictionary Is Nothing AndAlso Me._userDictionary.IsValid Then
                        ' A configured, valid UserDictionary object wins. Clearing the file name
                        ' afterwards skips the file-based add below, so the word is added only
                        ' once.
                        CheckerEngine.SetUserDictionary(Me._userDictionary)
                        CheckerEngine.AddWord(Me.Page.Request.Params("word"))
                        Me.userDictionaryFile = ""
                    End If
                    If (Not (Me.userDictionaryFile.Equals(""))) Then
                        ' The file name is resolved to an application path by Globals.appFilePath
                        ' before the engine opens it and adds the posted word.
                        CheckerEngine.SetUserDictionary(Globals.appFilePath(Me.Page, Me.userDictionaryFile))
                        CheckerEngine.AddWord(Me.Page.Request.Params("word"))
                    End If
                    ' Writes the script for the add button, passing its current (possibly
                    ' translated) caption.
                    output.Write(JSProv.getAddButtonInformJS(_addButton.Value))
                Catch ex As Exception
                    If Not Me.HideUserDictionaryErrors Then
                        ' Double quotes in the message become apostrophes and backslashes are
                        ' doubled, so the text stays inside the double-quoted alert literal. The
                        ' \r\n written into the literal becomes a line break in the browser.
                        output.Write("<script>function inform(){alert(""An error occured writing to the user dictionary:\r\n" & ex.Message.Replace(Chr(34), "'").Replace("\", "\\") & """);}window.onload=inform;</script>")
                    End If
                End Try
            Else
                ' A missing "textToCheck" becomes the literal word "NULL", which is then checked
                ' and shown like ordinary text.
                text = Me.Page.Request.Form.Get("textToCheck")
                If (text Is Nothing) Then
                    text = "NULL"
                End If
                ' Check to see if any carriage returns were typed.

                Me.useBackSlashR = text.IndexOf(ControlChars.Cr) > -1
                ' IndexOf returns -1 when the character is absent. For example, "a\r\nb" sets both
                ' flags and "a\nb" sets only the line-feed flag.
                Me.useBackSlashN = text.IndexOf(ControlChars.Lf) > -1

                ' For a user agent containing "SAFARI", line feeds are stripped and carriage
                ' returns alone mark line ends. For example, "a\r\nb" becomes "a\rb", and "a\nb"
                ' becomes "ab" with both flags forced to CR-only.
                If Me.Page.Request.Headers.Item("User-Agent") IsNot Nothing AndAlso Me.Page.Request.Headers.Item("User-Agent").ToUpper().IndexOf("SAFARI") > -1 Then
                    Me.useBackSlashN = False
                    Me.useBackSlashR = True
                    text = text.Replace(ControlChars.Lf, "")
                End If


                Me.mode = Me.Page.Request.Form.Get("mode")
                If (Me.mode Is Nothing) Then
                    Me.mode = "separate"
                End If
                Me.callBack = Me.Page.Request.Form.Get("callBack")
                If (Me.callBack Is Nothing) Then
                    Me.callBack = ""
                End If


                ' Unlike the other flags, this one is case-sensitive: only exactly "true" turns
                ' update mode on.
                useUpdate = (Me.Page.Request.Params("UseUpdate") IsNot Nothing AndAlso Me.Page.Request.Params("UseUpdate").Equals("true"))

                ' An empty or missing DictFile leaves the engine's current dictionary path
                ' unchanged.
                Me.dictFile = Me.Page.Request.Form.Get("DictFile")
                If (Not (Me.dictFile Is Nothing)) AndAlso (Not (Me.dictFile.Equals(""))) Then
                    CheckerEngine.DictFilePath = Globals.appFilePath(Me.Page, Me.dictFile)
                End If
                Me.userDictionaryFile = Me.Page.Request.Form.Get("UserDictionaryFile")
                If (Me.userDictionaryFile Is Nothing) Then
                    Me.userDictionaryFile = ""
                End If
                If (Not (Me.userDictionaryFile.Equals(""))) Then
                    ' The file-based user dictionary is set first, so a valid UserDictionary
                    ' object applied on the next line replaces it.
                    CheckerEngine.SetUserDictionary(Globals.appFilePath(Me.Page, Me.userDictionaryFile))
                End If
                If Not Me._userDictionary Is Nothing AndAlso Me._userDictionary.IsValid Then CheckerEngine.SetUserDictionary(Me._userDictionary)
                Me.suggestionsMethod = Me.Page.Request.Form.Get("SuggestionsMethod")
                If (Not (Me.suggestionsMethod Is Nothing)) AndAlso (Me.suggestionsMethod.Equals("PHONETIC_SUGGESTIONS")) Then
                    CheckerEngine.SetSuggestionsMethod(RapidSpellChecker.PHONETIC_SUGGESTIONS)
                Else
                    CheckerEngine.SetSuggestionsMethod(RapidSpellChecker.HASHING_SUGGESTIONS)
                End If
                ' Pattern used for each option below: the field changes only when the value is
                ' posted, and any posted value other than "true" (ignoring case) means False. The
                ' field is then pushed to the engine even when nothing was posted, so the engine
                ' always receives the control's default or configured value.
                If (Not (Me.Page.Request.Form.Get("IgnoreCapitalizedWords") Is Nothing)) Then
                    Me.ignoreCapitalizedWords = (Me.Page.Request.Form.Get("IgnoreCapitalizedWords").ToLower().Equals("true"))
                End If
                CheckerEngine.SetIgnoreCapitalizedWords(Me.ignoreCapitalizedWords)
                If (Not (Me.Page.Request.Form.Get("IgnoreXML") Is Nothing)) Then
                    Me.ignoreXML = (Me.Page.Request.Form.Get("IgnoreXML").ToLower().Equals("true"))
                End If
                CheckerEngine.IgnoreXML = Me.ignoreXML
                If (Not (Me.Page.Request.Form.Get("LookIntoHyphenatedText") Is Nothing)) Then
                    Me.lookIntoHyphenatedText = (Me.Page.Request.Form.Get("LookIntoHyphenatedText").ToLower().Equals("true"))
                End If
                CheckerEngine.LookIntoHyphenatedText = Me.lookIntoHyphenatedText
                ' The value is written unquoted into script, so only a dotted identifier such as
                ' "parent.editor" is taken. Anything else keeps the previous value.
                If (Not (Me.Page.Request.Form.Get("InterfaceObject") Is Nothing)) AndAlso isJsIdentifier(Me.Page.Request.Form.Get("InterfaceObject")) Then
                    Me.interfaceObject = Me.Page.Request.Form.Get("InterfaceObject")
                End If

                If Not (Me.Page.Request.Form.Get("FinishedListener") Is Nothing) AndAlso isJsIdentifier(Me.Page.Request.Form.Get("FinishedListener")) Then
                    Me.finishedListener = Me.Page.Request.Form.Get("FinishedListener")
                End If

                ' In this branch a bad GuiLanguage name throws out of DoRender, because no Try
                ' surrounds it.
                If (Not (Me.Page.Request.Form.Get("GuiLanguage") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("GuiLanguage").Equals(""))) Then
                    Me.guiLanguage = System.Enum.Parse(LanguageType.ENGLISH.GetType, Me.Page.Request.Form.Get("GuiLanguage"))
                End If
                If (Not (Me.Page.Request.Form.Get("LanguageParser") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("LanguageParser").Equals(""))) Then
                    ' The language parser is stored on the control and also pushed to the engine
                    ' right after.
                    Me.languageParser = System.Enum.Parse(LanguageType.ENGLISH.GetType, Me.Page.Request.Form.Get("LanguageParser"))
                End If
                CheckerEngine.LanguageParser = Me.languageParser
                If (Not (Me.Page.Request.Form.Get("ConsiderationRange") Is Nothing)) Then
                    ' Int16.Parse throws on non-numeric text or values outside -32768 to 32767.
                    ' For example, "5" is applied, while "1" or "0" is parsed but then skipped by
                    ' the greater-than-1 test.
                    Me.considerationRange = Int16.Parse(Me.Page.Request.Form.Get("ConsiderationRange"))
                End If
                If (Me.considerationRange > 1) Then
                    CheckerEngine.SetConsiderationRange(Me.considerationRange)
                End If
                If (Not (Me.Page.Request.Form.Get("SeparateHyphenWords") Is Nothing)) Then
                    Me.separateHyphenWords = (Me.Page.Request.Form.Get("SeparateHyphenWords").ToLower().Equals("true"))
                End If
                CheckerEngine.SetSeparateHyphenWords(Me.separateHyphenWords)
                If (Not (Me.Page.Request.Form.Get("ShowFinishedMessage") Is Nothing)) Then
                    Me.showFinishedMessage = (Me.Page.Request.Form.Get("ShowFinishedMessage").ToLower().Equals("true"))
                End If
                If (Not (Me.Page.Request.Form.Get("ShowNoErrorsMessage") Is Nothing)) Then
                    Me.showNoErrorsMessage = (Me.Page.Request.Form.Get("ShowNoErrorsMessage").ToLower().Equals("true"))
                End If
                ' Decides, together with finishClosesWindow, how the generated finish function
                ' behaves.
                If (Not (Me.Page.Request.Form.Get("CreatePopUpWindow") Is Nothing)) Then
                    Me.createdPopUpWindow = (Me.Page.Request.Form.Get("CreatePopUpWindow").ToLower().Equals("true"))
                End If
                If (Not (Me.Page.Request.Form.Get("SuggestSplitWords") Is Nothing)) Then
                    Me.suggestSplitWords = (Me.Page.Request.Form.Get("SuggestSplitWords").ToLower().Equals("true"))
                End If
                CheckerEngine.SuggestSplitWords = Me.suggestSplitWords
                If (Not (Me.Page.Request.Form.Get("CheckCompoundWords") Is Nothing)) Then
                    Me.checkCompoundWords = (Me.Page.Request.Form.Get("CheckCompoundWords").ToLower().Equals("true"))
                End If
                CheckerEngine.CheckCompoundWords = Me.checkCompoundWords

                ' Stored raw here. updateUIText validates it before building the notify call.
                If (Not (Me.Page.Request.Form.Get("CorrectionNotifyListener") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("CorrectionNotifyListener").Equals(""))) Then
                    Me.correctionNotifyListener = Me.Page.Request.Form.Get("CorrectionNotifyListener")
                End If

                If (Not (Me.Page.Request.Form.Get("FinishClosesWindow") Is Nothing)) Then
                    Me.finishClosesWindow = (Me.Page.Request.Form.Get("FinishClosesWindow").ToLower().Equals("true"))
                End If
                If Not (Me.Page.Request.Form.Get("Modal") Is Nothing) Then
                    modal = (Me.Page.Request.Form.Get("Modal").ToLower().Equals("true"))
                End If
                ' Once set for this request, openerWindow stays "parent.o" for every script
                ' generated afterwards, including the main body built by updateUIText.
                If modal Then openerWindow = "parent.o"
                If (Not (Me.Page.Request.Form.Get("InformFinishListenerOfState") Is Nothing)) Then
                    Me.informFinishListenerOfState = (Me.Page.Request.Form.Get("InformFinishListenerOfState").ToLower().Equals("true"))
                End If

                If (Not (Me.Page.Request.Form.Get("WarnDuplicates") Is Nothing)) Then
                    Me.warnDuplicates = (Me.Page.Request.Form.Get("WarnDuplicates").ToLower().Equals("true"))
                End If
                CheckerEngine.WarnDuplicates = Me.warnDuplicates

                If (Not (Me.Page.Request.Form.Get("IgnoreWordsWithDigits") Is Nothing)) Then
                    Me.ignoreWordsWithDigits = (Me.Page.Request.Form.Get("IgnoreWordsWithDigits").ToLower().Equals("true"))
                End If
                CheckerEngine.IgnoreWordsWithDigits = Me.ignoreWordsWithDigits
                ' Passed with finishedListener and postBackOnFinish into the global functions
                ' script, which only full-dialog mode writes.
                If (Not (Me.Page.Request.Form.Get("RswlClientID") Is Nothing)) AndAlso isJsIdentifier(Me.Page.Request.Form.Get("RswlClientID")) Then
                    Me.rswlClientID = Me.Page.Request.Form.Get("RswlClientID")
                End If
                If (Not (Me.Page.Request.Form.Get("PostBackOnFinish") Is Nothing)) Then
                    Me.postBackOnFinish = (Me.Page.Request.Form.Get("PostBackOnFinish").ToLower().Equals("true"))
                End If
                If (Not (Me.Page.Request.Form.Get("IgnoreURLsAndEmailAddresses") Is Nothing)) Then
                    Me.ignoreURLsAndEmailAddresses = (Me.Page.Request.Form.Get("IgnoreURLsAndEmailAddresses").ToLower().Equals("true"))
                End If
                CheckerEngine.IgnoreURLsAndEmailAddresses = Me.ignoreURLsAndEmailAddresses
                If (Not (Me.Page.Request.Form.Get("V2Parser") Is Nothing)) Then
                    Me.v2Parser = (Me.Page.Request.Form.Get("V2Parser").ToLower().Equals("true"))
                End If
                CheckerEngine.V2Parser = Me.v2Parser
                If (Not (Me.Page.Request.Form.Get("AllowMixedCase") Is Nothing)) Then
                    Me.allowMixedCase = (Me.Page.Request.Form.Get("AllowMixedCase").ToLower().Equals("true"))
                End If
                CheckerEngine.AllowMixedCase = Me.allowMixedCase
                If (Not (Me.Page.Request.Form.Get("SSLFriendlyPage") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("SSLFriendlyPage").Equals(""))) Then
                    Me.sslFriendlyPage = Me.Page.Request.Form.Get("SSLFriendlyPage")
                End If

                ' The posted label is HTML-encoded and appended to the label's existing text
                ' instead of replacing it. Its final value decides whether the default layout
                ' draws the label row.
                If (Not (Me.Page.Request.Form.Get("FieldDisplayText") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("FieldDisplayText").Equals(""))) Then
                    Me._fieldDisplayTextLabel.Text &= HttpUtility.HtmlEncode(Me.Page.Request.Form.Get("FieldDisplayText"))
                End If

                ' Only a non-empty posted value changes undo. The undo button's visibility then
                ' follows it, which controls the undo row in the default layout.
                If (Not (Me.Page.Request.Form.Get("EnableUndo") Is Nothing)) AndAlso (Not (Me.Page.Request.Form.Get("EnableUndo").Equals(""))) Then
                    Me._enableUndo = (Me.Page.Request.Form.Get("EnableUndo").ToLower() = "true")
                End If

                Me.UndoButton.Visible = Me._enableUndo

                ' Must run after every form value is read, because it bakes useBackSlashR/N,
                ' openerWindow, guiLanguage, the message flags and _enableUndo into the main
                ' script. It also resets the javascript field.
                updateUIText()

                'plays with &nbsp; &gt&lt; &amp; etc.
                If (Me.ignoreXML) Then
                    ' Entities are converted before checking, so bad-word start and end positions
                    ' refer to the converted text. That is also the text written to the client
                    ' "text" variable.
                    Me.text = RapidSpellChecker.convertHtmlEntities(Me.text)
                End If

                'Output javascript to client
                If useUpdate Then
                    ' Discards the main body script from updateUIText. Instead it defines a
                    ' refresh function that copies badWords, text and the interface object into
                    ' the parent frame, resets the parent's word index, updates the parent's label
                    ' through jsStringEscape, and calls the parent's refresh and activateButtons
                    ' on load.
                    javascript = "function refresh(){if(parent.document.getElementById('" & _fieldDisplayTextLabel.ClientID & "')){parent.document.getElementById('" & _fieldDisplayTextLabel.ClientID & "').innerHTML='" & jsStringEscape(_fieldDisplayTextLabel.Text) & "';}parent.badWords = badWords; parent.interfaceObject = parent." & openerWindow & "." & interfaceObject & "; parent.currentWordIndex=0; parent.text = text; parent.refresh();parent.activateButtons();}window.onload=refresh;"
                Else
                    ' Appends the finish function after the main body. The interface object is
                    ' passed only in popup mode (case-insensitive), and the last argument is true
                    ' when the browser name contains "IE".
                    javascript &= JSProv.getFinishFunctionJS(openerWindow, If(Me.mode.ToLower() <> "popup", Nothing, Me.interfaceObject), Me.createdPopUpWindow, Me.finishClosesWindow, (Me.Page.Request.Browser.Browser.ToUpper().IndexOf("IE") > -1))

                End If


                output.Write("<script>" & javascript & "</script>")
                If Not (_documentDomain Is Nothing) Then output.Write("<script language='Javascript'>document.domain='" & _documentDomain & "'</script>")
                output.Write("    <script language=""JavaScript"">")
                ' Exposes the label's client id as a global, so client script can find the label
                ' even when naming containers change its id.
                output.Write("var rsw_fieldDisplayTextLabelID='" & _fieldDisplayTextLabel.ClientID & "';")
                output.Write(JSProv.getDocumentTextBoxStyleJS())
                _previewPaneStyle.AddAttributesToRender(output)
                ' Backslashes in the user dictionary file name are doubled so a Windows path
                ' survives inside a JavaScript string literal.
                output.Write(JSProv.getGlobalVarsJS(Me.mode, Me.ignoreXML, Me.callBack, Me.userDictionaryFile.Replace("\", "\\")))
                output.Write("    </script>")
                output.Write("    <script language=""JavaScript""> ")
                ' Only the full dialog needs the global functions. In update mode the parent frame
                ' already has them.
                If Not useUpdate Then output.Write(JSProv.getGlobalFuncsJS(Me.subDomainOperation, _
                             Me.postBackOnFinish, Me.openerWindow, Me.rswlClientID, Me.finishedListener, Me.informFinishListenerOfState, Me.Page.Request.Browser.Browser.ToUpper().IndexOf("IE") > -1))

                ' escText must run before lineEnd. escText doubles backslashes, so running it
                ' after lineEnd would turn the "\r" and "\n" escapes into literal backslashes.
                output.Write("    var text = """ & Me.lineEnd(Me.escText(Me.text)) & """;")
                output.Write("    var badWords = [")
                ' The engine is configured above before this call. NextBadWord then walks its
                ' results in order, and FindSuggestions takes no argument, so it is called while
                ' each word is the current one.
                CheckerEngine.Check(Me.text)
                Dim count As Integer = 0
                ' An exception stops the loop and is logged to page trace. The closing "];" below
                ' is still written, so badWords holds only the entries completed before the
                ' failure.
                Try
                    'I decided to get rid of collections - they may be easy to use but they are 
                    'way too heavy weight.  Ditched em for lean and mean arraylists!
                    Dim nextWord As BadWord = CheckerEngine.NextBadWord()
                    While Not nextWord Is Nothing
                        If (count > 0) Then output.Write(",")
                        count = (count + 1)
                        ' Each entry carries the raw word, its URL-encoded form in e, and its
                        ' start and end offsets. For example, a bad word "teh" at offset 4 might
                        ' be written as {text:"teh",e:"teh",start:4,end:7,suggestions:[.
                        output.Write("{text:""" & nextWord.GetWord() & """,e:""" + Me.Page.Server.UrlEncode(nextWord.GetWord()) + """,start:" & nextWord.GetStartPosition() & ",end:" & nextWord.GetEndPosition() & ",suggestions:[")
                        Dim suggestions As System.Collections.ArrayList
                        ' A word flagged as a repeat gets the single localized "Remove duplicate
                        ' word" entry instead of dictionary suggestions.
                        If nextWord.Reason = BadWord.REASON_DUPLICATE Then
                            suggestions = Me.removeDuplicateWordSuggestion
                        Else
                            suggestions = CheckerEngine.FindSuggestions()
                        End If
                        Dim i As Integer
                        ' Writes each suggestion quoted, with commas only between items. Two
                        ' suggestions give "the","then", and an empty list gives [].
                        For i = 0 To suggestions.Count - 1
                            output.Write("""" & CStr(suggestions.Item(i)) & """")
                            If (i < (suggestions.Count() - 1)) Then output.Write(",")
                        Next i
                        output.Write("]}")
                        nextWord = CheckerEngine.NextBadWord()
                    End While
                Catch ex As Exception
                    Me.Page.Trace.Warn("RapidSpellWeb", ex.Message, ex)
                End Try
                output.Write("    ]; ")
                output.Write("    </script>")
                If Not useUpdate Then
                    ' getParentForm finds the nearest HtmlForm ancestor. Inside a server form the
                    ' control writes no form of its own and only hooks the existing form's submit
                    ' through script.
                    Dim formExists As Boolean = Not getParentForm(Parent) Is Nothing
                    If Not formExists Then
                        If (Me.mode.Equals("separate")) Then
                            ' In separate mode the form posts to callBack. The action is
                            ' HTML-attribute encoded and its apostrophes become &#39;, because the
                            ' attribute is single-quoted. The onsubmit handler runs change() and
                            ' cancels the submit, so pressing Enter applies the change.
                            output.Write("    <form name='RapidSpellCheckerForm' method='POST' action='" & HttpUtility.HtmlAttributeEncode(Me.callBack).Replace("'", "&#39;") & "' onsubmit='change();return false;'>")
                        Else
                            output.Write("    <form name='RapidSpellCheckerForm' method='POST' action='' onsubmit='change();return false;'>")
                        End If
                    Else
                        output.Write("<script type=text/javascript>" & JSProv.getFormOnSubmitJS() & "</script>")
                    End If
                    ' Hidden fields carried on the post back: RSCallBack marks the request, and
                    ' CorrectedText is left empty for the client to fill.
                    output.Write("    <input type='hidden' name='RSCallBack' value='true'>")
                    output.Write("    <input type='hidden' name='CorrectedText' value=''>")
                    Dim sourceOptionStr As String = ""
                    ' Iframe source choice: sslFriendly without subdomain mode uses
                    ' sslFriendlyPage, subdomain mode uses RSWifboot.html, and otherwise no src
                    ' attribute is written.
                    If _sslFriendly AndAlso Not subDomainOperation Then
                        sourceOptionStr = "src='" & sslFriendlyPage & "' "
                    ElseIf Me.subDomainOperation Then
                        sourceOptionStr = "src='RSWifboot.html' "
                    End If
                    ' A Nothing layout or empty Html selects the built-in table. Otherwise the
                    ' template branch below is used.
                    If (_layout Is Nothing OrElse _layout.Html.Equals("")) Then
                        ' The outer and inner tables reuse the control's Width and Height, and the
                        ' iframe uses the preview pane style's own size.
                        output.Write("    <table cellSpacing=0 cellPadding=1 width=" & Me.Width.ToString & " height=" & Me.Height.ToString & " border=0>")
                        If (_fieldDisplayTextLabel.Text <> "") Then
                            output.Write("            <tr><td colspan=2>")
                            _fieldDisplayTextLabel.RenderControl(output)
                            output.Write("</td></tr>")
                        End If
                        output.Write("            <tr>")
                        output.Write("            <td valign=top width=" & Me.Width.ToString & " colspan=2 align=center>")
                        output.Write("                    <table border=0 width=" & Me.Width.ToString & " height=" & Me.Height.ToString & "  cellpadding=1>")
                        output.Write("                            <tr><td width=" & Me._previewPaneStyle.Width.ToString & " align=center>")
                        output.Write("    <iframe " & sourceOptionStr & "name='documentTextPanel' width=" & Me._previewPaneStyle.Width.ToString & " height=" & Me._previewPaneStyle.Height.ToString & "></iframe>")

                        output.Write("                            </td>")
                        output.Write("                    </table>")
                        output.Write("            </td>")
                        output.Write("            <tr>")
                        output.Write("            <td>")
                        _changeToLabel.RenderControl(output)
                        output.Write("            </td><td rowspan=4 align=right>")
                        ' The right-hand cell spans four rows and holds a fixed 170-high button
                        ' column.
                        output.Write("            <table border=0 cellpadding=2 height=170>")
                        output.Write("                    <tr><td>")
                        _ignoreButton.RenderControl(output)
                        output.Write("                    </td></tr>")
                        output.Write("                    <tr><td>")
                        _ignoreAllButton.RenderControl(output)
                        output.Write("                    </td></tr>")
                        output.Write("                    <tr><td>")
                        ' The Add button appears only when the engine's user dictionary exists and
                        ' is valid. The row it closes leaves a new <tr><td> open, which the Change
                        ' button then fills.
                        If Me.CheckerEngine.userDictionary IsNot Nothing AndAlso _
                        Me.CheckerEngine.userDictionary.IsValid Then
                            _addButton.RenderControl(output)
                            output.Write("                    </td></tr>")
                            output.Write("                    <tr><td>")
                        End If

                        _changeButton.RenderControl(output)
                        output.Write("                    </td></tr>")
                        output.Write("                    <tr><td>")
                        _changeAllButton.RenderControl(output)
                        output.Write("                    </td></tr>    ")
                        ' The undo row appears only when EnableUndo made the button visible.
                        If Me._undoButton.Visible Then
                            output.Write("                    <tr><td>")
                            _undoButton.RenderControl(output)
                            output.Write("                    </td></tr>    ")
                        End If
                        output.Write("                    <tr><td>")
                        _finishButton.RenderControl(output)
                        output.Write("                    </td></tr>")
                        output.Write("            </table>")
                        output.Write("            </td>")
                        output.Write("            </tr>")
                        output.Write("                    <tr><td>")
                        _changeToBox.RenderControl(output)
                        output.Write("                    </td></tr><tr><td>")
                        _suggestionsLabel.RenderControl(output)
                        output.Write("                    </td></tr><tr><td>")
                        _suggestionsBox.RenderControl(output)
                        output.Write("            </td></tr>")
                        output.Write("    </table>")
                    Else
                        Dim s As String
                        ' Each template piece is checked against the placeholders in this order,
                        ' and the first match replaces the whole piece with that control. For
                        ' example, a piece "<ChangeButton/>" renders the change button, and any
                        ' other text in that piece is not written. An "<AddButton/>" piece with no
                        ' valid user dictionary falls through to the last branch and is written as
                        ' is.
                        For Each s In _layout.HtmlArray
                            If s.IndexOf("<PreviewPane/>") > -1 Then
                                output.Write("<iframe " & sourceOptionStr & " name='documentTextPanel' width=" & Me._previewPaneStyle.Width.ToString & " height=" & Me._previewPaneStyle.Height.ToString & "></iframe>")
                            ElseIf s.IndexOf("<IgnoreButton/>") > -1 Then
                                _ignoreButton.RenderControl(output)
                            ElseIf s.IndexOf("<IgnoreAllButton/>") > -1 Then
                                _ignoreAllButton.RenderControl(output)
                            ElseIf s.IndexOf("<ChangeButton/>") > -1 Then
                                _changeButton.RenderControl(output)
                            ElseIf s.IndexOf("<ChangeAllButton/>") > -1 Then
                                _changeAllButton.RenderControl(output)
                            ElseIf s.IndexOf("<FinishButton/>") > -1 Then
                                _finishButton.RenderControl(output)
                            ElseIf s.IndexOf("<UndoButton/>") > -1 Then
                                _undoButton.RenderControl(output)
                            ElseIf s.IndexOf("<ChangeToLabel/>") > -1 Then
                                _changeToLabel.RenderControl(output)
                            ElseIf s.IndexOf("<ChangeToBox/>") > -1 Then
                                _changeToBox.RenderControl(output)
                            ElseIf s.IndexOf("<SuggestionsLabel/>") > -1 Then
                                _suggestionsLabel.RenderControl(output)
                            ElseIf s.IndexOf("<SuggestionsBox/>") > -1 Then
                                _suggestionsBox.RenderControl(output)
                            ElseIf s.IndexOf("<AddButton/>") > -1 AndAlso Me.CheckerEngine.userDictionary IsNot Nothing AndAlso _
                         Me.CheckerEngine.userDictionary.IsValid Then
                                _addButton.RenderControl(output)
                            ElseIf s.IndexOf("<FieldDisplayLabel/>") > -1 Then
                                _fieldDisplayTextLabel.RenderControl(output)
                            Else
                                output.Write(s)
                            End If
                        Next s
                    End If
                    ' A form is closed only if this control opened one.
                    If Not formExists Then output.Write("    </form>")
                    ' A zero-size, borderless iframe named addWordFrame is written on every full
                    ' render. It uses the same source choice as the preview pane.
                    output.Write("     <iframe " & sourceOptionStr & " width=0 height=0 name='addWordFrame' id='addWordFrame' style='border: none;'></iframe>")
                End If
            End If
        End Sub


        ''' <summary>
        ''' Prepares text for a double-quoted JavaScript literal: it escapes backslashes and quotes,
        ''' and splits script tags so they can't end the script block.
        ''' </summary>
        Private Function escText(ByVal t As String) As String
            ' Starting at -2 makes the first search begin at 0. After a backslash is inserted at
            ' index, the original character sits at index+1, so searching from index+2 skips both.
            ' For example, "a\b" finds 1, becomes "a\\b", and resumes at 3.
            Dim index As Integer = -2

            ' replace "\" with "\\"
            While True
                index = t.IndexOf("\", index + 2)

                If index <= -1 Then
                    Exit While
                End If

                t = t.Substring(0, index) & "\" & t.Substring(index)
            End While

            index = -2

            ' replace """ with "\""
            While True
                ' Runs after the backslash pass, so the backslashes added before quotes are not
                ' doubled. For example, a"b becomes a\"b.
                index = t.IndexOf("""", index + 2)

                If index <= -1 Then
                    Exit While
                End If

                t = t.Substring(0, index) & "\" & t.Substring(index)
            End While

            index = 0

            While True
                ' The search is case-insensitive through ToLower. The seven characters "<script"
                ' are replaced with <scr"+"ipt, which the browser joins back inside the literal.
                ' The next search from the same index no longer matches, so the loop ends.
                ' "<SCRIPT>" becomes <scr"+"ipt> in lower case.
                index = t.ToLower().IndexOf("<script", index)

                If index <= -1 Then
                    Exit While
                End If

                t = t.Substring(0, index) & "<scr""+""ipt" & t.Substring(index + 7)
            End While

            index = 0

            While True
                ' Same splitting for the eight characters of "</script", so the text cannot close
                ' the surrounding script element.
                index = t.ToLower().IndexOf("</script", index)

                If index <= -1 Then
                    Exit While
                End If

                t = t.Substring(0, index) & "</scr""+""ipt" & t.Substring(index + 8)
            End While

            Return t

        End Function

        ''' <summary>
        ''' Entry point that starts the ancestor search with a count of 0.
        ''' </summary>
        Private Shared Function getParentForm(ByVal ctrlIn As Control) As HtmlControls.HtmlForm
            Return getParentForm(ctrlIn, 0)
        End Function

        ''' <summary>
        ''' Returns the control itself if it is an HtmlForm. Otherwise it follows Parent upward and
        ''' returns Nothing once a control has no parent.
        ''' </summary>
        Private Shared Function getParentForm(ByVal ctrlIn As Control, ByVal iCount As Integer) As HtmlControls.HtmlForm

            If TypeOf ctrlIn Is HtmlControls.HtmlForm Then
                Return TryCast(ctrlIn, HtmlControls.HtmlForm)
            End If

            iCount += 1

            If iCount < 100 AndAlso ctrlIn.Parent IsNot Nothing Then
                Return getParentForm(ctrlIn.Parent)
            End If

            Return Nothing
        End Function

        ' Replaces each carriage return with \r and each line feed with \n,
        ' so that the text can be written into a JavaScript string literal.
        Private Function lineEnd(ByVal t As String) As String
            t = t.Replace(ControlChars.Cr, "\r")
            Return t.Replace(ControlChars.Lf, "\n")
        End Function

        ' Escapes text for use inside a single or double quoted JavaScript string literal.
        Private Shared Function jsStringEscape(ByVal t As String) As String
            ' Backslashes are escaped first, so the backslashes added for quotes and line ends are
            ' not doubled. < and > become \x3C and \x3E, so the result holds no literal angle
            ' brackets.
            Return t.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace("<", "\x3C").Replace(">", "\x3E").Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n")
        End Function

        ' True when the value is a plain or dotted JavaScript identifier.
        Private Shared Function isJsIdentifier(ByVal s As String) As Boolean
            ' The first character of each segment must be a letter, _ or $, and later characters
            ' may also be digits. "parent.editor" and "$a.b_1" match, while "a.b()" and "1x" do
            ' not. \z also rejects a trailing line break, which $ would allow.
            Return Regex.IsMatch(s, "^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*\z")
        End Function

        Protected Overrides Sub RenderContents(ByVal output As HtmlTextWriter)
            ' Everything goes through DoRender, so the output sits inside the outer tag that
            ' WebControl renders for this control.
            DoRender(output)
        End Sub

        ''' <summary>
        ''' Draws a static designer preview. It reapplies ids and handlers, fills empty captions
        ''' with English defaults, lists sample suggestions, and draws the preview pane as a
        ''' bordered table with sample highlighted text instead of an iframe.
        ''' </summary>
        Public Sub RenderForDesign(ByVal output As HtmlTextWriter)
            _changeToBox.Name = "word"
            _changeToBox.ID = "word"
            _suggestionsBox.Name = "suggestions"
            _suggestionsBox.ID = "suggestions"
            ' Items are cleared first, so repeated design renders do not pile up the sample
            ' entries.
            _suggestionsBox.Items.Clear()
            _suggestionsBox.Items.Add("Suggestions")
            _suggestionsBox.Items.Add("Go")
            _suggestionsBox.Items.Add("Here")

            _suggestionsBox.Size = 6
            _suggestionsBox.Multiple = False
            _suggestionsBox.Attributes.Add("onChange", "changeSuggestions()")
            If (_changeToLabel.Text.Equals("")) Then
                _changeToLabel.Text = "Change To:"
            End If
            If (_suggestionsLabel.Text.Equals("")) Then
                _suggestionsLabel.Text = "Suggestions:"
            End If

            ' Captions that were blanked in the designer get their default text back. Captions
            ' with a value are left as they are.
            If (_addButton.Value.Equals("")) Then
                _addButton.Value = "Add"
            End If
            _addButton.Attributes.Add("onclick", "addCurrent()")
            _addButton.Name = "addButton"
            _addButton.ID = "addButton"

            If (_ignoreButton.Value.Equals("")) Then
                _ignoreButton.Value = "Ignore"
            End If
            _ignoreButton.Attributes.Add("onclick", "ignoreCurrent()")
            _ignoreButton.Name = "ignoreButton"
            _ignoreButton.ID = "ignoreButton"

            If (_ignoreAllButton.Value.Equals("")) Then
                _ignoreAllButton.Value = "Ignore All"
            End If
            _ignoreAllButton.Attributes.Add("onclick", "ignoreAll()")
            _ignoreAllButton.Name = "ignoreAllButton"
            _ignoreAllButton.ID = "ignoreAllButton"


            If (_changeButton.Value.Equals("")) Then
                _changeButton.Value = "Change"
            End If
            _changeButton.Attributes.Add("onclick", "change()")
            _changeButton.Name = "changeButton"
            _changeButton.ID = "changeButton"


            If (_changeAllButton.Value.Equals("")) Then
                _changeAllButton.Value = "Change All"
            End If
            _changeAllButton.Attributes.Add("onclick", "changeAll()")
            _changeAllButton.Name = "changeAllButton"
            _changeAllButton.ID = "changeAllButton"

            If (_finishButton.Value.Equals("")) Then
                _finishButton.Value = "Finish"
            End If
            _finishButton.Attributes.Add("onclick", "finish(true);")
            _finishButton.Name = "cancelButton"
            _finishButton.ID = "cancelButton"

            If (_undoButton.Value.Equals("")) Then
                _undoButton.Value = "Undo"
            End If
            _undoButton.Attributes.Add("onclick", "undoChange();")
            _undoButton.Name = "undoButton"
            _undoButton.ID = "undoButton"

            If (_layout Is Nothing OrElse _layout.Html.Equals("")) Then
                output.Write("    <table cellspacing=0 cellpadding=1 width=" & Me.Width.ToString & " height=" & Me.Height.ToString & " border=0>")
                ' When the label is empty, b remembers that a placeholder was put in for drawing,
                ' and the label is cleared again afterwards so the placeholder is not kept.
                Dim b As Boolean = False
                If (_fieldDisplayTextLabel.Text = "") Then
                    b = True
                    _fieldDisplayTextLabel.Text = "Text field label"
                End If
                output.Write("            <tr><td colspan=2>")
                _fieldDisplayTextLabel.RenderControl(output)
                output.Write("</td></tr>")
                If (b) Then
                    _fieldDisplayTextLabel.Text = ""
                End If
                output.Write("            <tr>")
                output.Write("            <td valign=top width=" & Me.Width.ToString & " colspan=2 align=center height=100%>")
                output.Write("                    <table border=0 width=" & Me.Width.ToString & " height=100% cellpadding=1>")
                output.Write("                            <tr><td width=" & Me._previewPaneStyle.Width.ToString & " align=center>")
                ' The sample pane uses the style's body CSS and its bad-word highlight style, so
                ' designer changes to PreviewPaneStyle show up at once.
                output.Write("    <table border=1 cellpadding=0 cellspacing=0 width=" & Me._previewPaneStyle.Width.ToString & " height=" & Me._previewPaneStyle.Height.ToString & "><tr><td valign=top align=left style='" & _previewPaneStyle.GetStyleOfBody() & "'>This is <font style='" & _previewPaneStyle.BadWordHighlightStyle & "'>highlighted</font>.</td></tr></table>")

                output.Write("                            </td>")
                output.Write("                    </table>")
                output.Write("            </td>")
                output.Write("            <tr>")
                output.Write("            <td>")
                _changeToLabel.RenderControl(output)
                output.Write("            </td><td rowspan=4 align=right>")
                output.Write("            <table border=0 cellpadding=2  height=170>")
                output.Write("                    <tr><td>")
                _ignoreButton.RenderControl(output)
                output.Write("                    </td></tr>")
                output.Write("                    <tr><td>")
                _ignoreAllButton.RenderControl(output)
                output.Write("                    </td></tr>")
                output.Write("                    <tr><td>")
                _changeButton.RenderControl(output)
                output.Write("                    </td></tr>")
                output.Write("                    <tr><td>")
                _changeAllButton.RenderControl(output)
                output.Write("                    </td></tr>    ")
                If Me._undoButton.Visible Then
                    output.Write("                    <tr><td>")
                    _undoButton.RenderControl(output)
                    output.Write("                    </td></tr>    ")
                End If
                output.Write("                    <tr><td>")
                _finishButton.RenderControl(output)
                output.Write("                    </td></tr>")
                output.Write("            </table>")
                output.Write("            </td>")
                output.Write("            </tr>")
                output.Write("                    <tr><td>")
                _changeToBox.RenderControl(output)
                output.Write("                    </td></tr><tr><td>")
                _suggestionsLabel.RenderControl(output)
                output.Write("                    </td></tr><tr><td>")
                _suggestionsBox.RenderControl(output)
                output.Write("            </td></tr>")
                output.Write("    </table>")
                Return
            End If
            Dim s As String
            ' Unlike DoRender, the design template always shows the Add button. It has no
            ' FieldDisplayLabel case, so that placeholder is written as text.
            For Each s In _layout.HtmlArray
                If s.IndexOf("<PreviewPane/>") > -1 Then
                    output.Write("<table border=1 cellpadding=0 cellspacing=0 width=" & Me._previewPaneStyle.Width.ToString & " height=" & Me._previewPaneStyle.Height.ToString & "><tr><td valign=top align=left style='" & _previewPaneStyle.GetStyleOfBody() & "'>This is <font style='" & _previewPaneStyle.BadWordHighlightStyle & "'>highlighted</font>.</td></tr></table>")
                ElseIf s.IndexOf("<IgnoreButton/>") > -1 Then
                    _ignoreButton.RenderControl(output)
                ElseIf s.IndexOf("<IgnoreAllButton/>") > -1 Then
                    _ignoreAllButton.RenderControl(output)
                ElseIf s.IndexOf("<ChangeButton/>") > -1 Then
                    _changeButton.RenderControl(output)
                ElseIf s.IndexOf("<ChangeAllButton/>") > -1 Then
                    _changeAllButton.RenderControl(output)
                ElseIf s.IndexOf("<FinishButton/>") > -1 Then
                    _finishButton.RenderControl(output)
                ElseIf s.IndexOf("<ChangeToLabel/>") > -1 Then
                    _changeToLabel.RenderControl(output)
                ElseIf s.IndexOf("<ChangeToBox/>") > -1 Then
                    _changeToBox.RenderControl(output)
                ElseIf s.IndexOf("<SuggestionsLabel/>") > -1 Then
                    _suggestionsLabel.RenderControl(output)
                ElseIf s.IndexOf("<SuggestionsBox/>") > -1 Then
                    _suggestionsBox.RenderControl(output)
                ElseIf s.IndexOf("<AddButton/>") > -1 Then
                    _addButton.RenderControl(output)
                ElseIf s.IndexOf("<UndoButton/>") > -1 Then
                    _undoButton.RenderControl(output)
                Else
                    output.Write(s)
                End If
            Next s
        End Sub

        ''' <summary>
        ''' Localizes the dialog for guiLanguage and rebuilds the main body script. It reads the
        ''' newline flags, opener window, message flags, undo setting and CSS link already set on
        ''' the control, so callers run it after those are final.
        ''' </summary>
        Private Sub updateUIText()
            Dim correctionNotifyJS As String = ""
            If (Not Me.correctionNotifyListener Is Nothing) AndAlso isJsIdentifier(Me.correctionNotifyListener) Then
                ' Builds a call to the opener's listener with the current bad word's start, the
                ' original word taken by JavaScript substring(start, end) (end exclusive), and the
                ' replacement typed in the "word" box.
                correctionNotifyJS = Me.openerWindow + "." + Me.correctionNotifyListener + "(badWords[index].start, text.substring(badWords[index].start,badWords[index].end), document.forms[0].word.value);"
            End If
            ' CultureText.Get translates the configured text for guiLanguage before it is wrapped
            ' in the message script.
            Dim finishedMessageJS As String = JSProv.getFinishedMessageJS(CultureText.Get(_finishedText, guiLanguage))
            Dim noErrorMessageJS As String = JSProv.getNoErrorsMessageJS(CultureText.Get(_noErrorsText, guiLanguage))
            ' Cleared before adding, so the list always holds one element however often this runs.
            removeDuplicateWordSuggestion.Clear()
            removeDuplicateWordSuggestion.Add(CultureText.Get("Remove duplicate word", guiLanguage))


            ' A turned-off message is passed as an empty script, so no message code is emitted for
            ' it.
            If Not Me.showFinishedMessage Then
                finishedMessageJS = ""
            End If
            If Not Me.showNoErrorsMessage Then
                noErrorMessageJS = ""
            End If
            ' Assigns rather than appends, so whatever javascript held before is replaced.
            ' DoRender appends or substitutes its own code afterwards.
            javascript = JSProv.getMainBodyJS(CultureText.Get("No Suggestions.", guiLanguage), useBackSlashR, useBackSlashN, ScriptFilterLevel, CultureText.Get("Remove duplicate word", guiLanguage), finishedMessageJS, noErrorMessageJS, correctionNotifyJS, CultureText.Get("Adding...", guiLanguage), guiLanguage, subDomainOperation, openerWindow, _enableUndo, _cssLink)

            ' Adds the localized "No Suggestions." entry to the list box each time this runs.
            Me._suggestionsBox.Items.Add(CultureText.Get("No Suggestions.", guiLanguage))
            ' Each caption's current text is the lookup key. Default "Change To:" goes in and the
            ' guiLanguage version comes out, while a caption set through the properties is passed
            ' in as given.
            Me._changeToLabel.Text = CultureText.Get(Me._changeToLabel.Text, guiLanguage)
            Me._suggestionsLabel.Text = CultureText.Get(Me._suggestionsLabel.Text, guiLanguage)
            Me._addButton.Value = CultureText.Get(Me._addButton.Value, guiLanguage)
            Me._ignoreButton.Value = CultureText.Get(Me._ignoreButton.Value, guiLanguage)
            Me._ignoreAllButton.Value = CultureText.Get(Me._ignoreAllButton.Value, guiLanguage)
            Me._changeButton.Value = CultureText.Get(Me._changeButton.Value, guiLanguage)
            Me._changeAllButton.Value = CultureText.Get(Me._changeAllButton.Value, guiLanguage)
            Me._finishButton.Value = CultureText.Get(Me._finishButton.Value, guiLanguage)
            Me._undoButton.Value = CultureText.Get(Me._undoButton.Value, guiLanguage)
        End Sub

#Region "Property Accessors"
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The 'add' word button.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property AddButton() As RSButton
            Get
                Return Me._addButton
            End Get
        End Property

        ''' <summary>
        ''' When true, it shares one dictionary between all instances on the page.  Using this will result in massive performance gains!
        ''' </summary>
        ''' <remarks>Set this to true to get a massive (2x to 4x) performance gain, however, do not do this if other usage might try to access the dictionary file at the same time.
        ''' if different dictionaries are used then do not use this either, because it only caches one dictionary datastructure.  
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <NotifyParentProperty(False)> _
        <Browsable(True)> _
        <Description("Whether to cache the main dictionary, this will result in large performance gains.  WARNING, do not do this if using more than one dictionary across the application.")> _
        <PersistenceMode(PersistenceMode.Attribute)> _
        <Category("Behavior")> _
        Public Property CacheDictionary() As Boolean
            Get
                ' Applied in DoRender on every request, and only when the engine is a
                ' RapidSpellChecker.
                Return _cacheDictionary
            End Get
            Set(ByVal Value As Boolean)
                _cacheDictionary = Value
            End Set
        End Property


        ''' <summary>
        ''' The 'change all' button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The 'change all' button.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property ChangeAllButton() As RSButton
            Get
                Return _changeAllButton
            End Get
        End Property
        ''' <summary>
        ''' The 'change' word button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The 'change' word button.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property ChangeButton() As RSButton
            Get
                Return _changeButton
            End Get
        End Property

        ''' <summary>
        ''' The text box where the 'change to' word is displayed. 
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The text box where the 'change to' word is displayed. ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         Public ReadOnly Property ChangeToBox() As RSText
            Get
                Return _changeToBox
            End Get
        End Property

        ''' <summary>
        ''' Change to text box label.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" Change to text box label.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property ChangeToLabel() As RSLabel
            Get
                Return _changeToLabel
            End Get
        End Property

        ''' <summary>
        ''' provides access to the checker engine in order to programatically add words to the user dictionary.
        ''' </summary>
        Public Property CheckerEngine() As ICheckerEngine
            Get
                ' Creates the default engine on first access. A caller can assign another
                ' ICheckerEngine beforehand, and DoRender then configures and uses that one.
                If (_rapidSpellChecker Is Nothing) Then _rapidSpellChecker = New RapidSpellChecker(Me.lk)

                Return _rapidSpellChecker
            End Get
            Set(ByVal Value As ICheckerEngine)
                _rapidSpellChecker = Value
            End Set
        End Property


        Public Overrides Property EnableViewState() As Boolean
            Get
                ' Always reports False whatever was set. The setter still passes the value to the
                ' base property.
                Return False
            End Get
            Set(ByVal Value As Boolean)
                MyBase.EnableViewState = Value
            End Set
        End Property

        ''' <summary>
        ''' The field being checked label
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
        <Description("The field being checked label")> _
        <NotifyParentProperty(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public ReadOnly Property FieldDisplayTextLabel() As RSLabel
            Get
                Return _fieldDisplayTextLabel
            End Get
        End Property

        ''' <summary>
        ''' The 'finish' button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The 'finish' button.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property FinishButton() As RSButton
            Get
                Return _finishButton
            End Get
        End Property

        ''' <summary>
        ''' The text displayed when the spell check finishes.
        ''' </summary>
        <PersistenceMode(PersistenceMode.Attribute)> _
         <Category("Appearance-Text")> _
         <Description("The text displayed when the spell check finishes.")> _
         <NotifyParentProperty(True)> _
             <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         Public Property FinishedText() As String
            Get
                Return _finishedText
            End Get
            Set(ByVal Value As String)
                ' Translated through CultureText in updateUIText and shown only when
                ' ShowFinishedMessage stays true.
                _finishedText = Value
            End Set
        End Property

        ''' <summary>
        ''' When errors occur with the user dictionary, they are reported to the user if this==false.
        ''' </summary>
        <Browsable(True)> _
        <Category("Behavior")> _
        <Description("When errors occur with the user dictionary, they are reported to the user if this==false.")> _
        <NotifyParentProperty(True)> _
        <PersistenceMode(PersistenceMode.Attribute)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property HideUserDictionaryErrors() As Boolean
            Get
                ' Only the add-word path checks this. When it is true, exceptions there are
                ' swallowed without any script output.
                Return _hideUserDictionaryErrors
            End Get
            Set(ByVal Value As Boolean)
                _hideUserDictionaryErrors = Value
            End Set
        End Property


        ''' <summary>
        ''' The 'ignore all' button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" The 'ignore all' button.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property IgnoreAllButton() As RSButton
            Get
                Return _ignoreAllButton
            End Get
        End Property

        ''' <summary>
        ''' The 'ignore' word button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
           <Category("Appearance")> _
           <RefreshProperties(RefreshProperties.All)> _
           <Description(" The 'ignore' word button.  ")> _
           <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
           <NotifyParentProperty(True)> _
           Public ReadOnly Property IgnoreButton() As RSButton
            Get
                Return _ignoreButton
            End Get
        End Property

        ''' <summary>
        ''' The Html layout template used to layout this control. Typically the Layout.Html property is used  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Layout")> _
         <Description("The Html layout template used to layout this control. Typically the Layout.Html property is used  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
         <Browsable(True)> _
         Public Property Layout() As Layout
            Get
                Return _layout
            End Get
            Set(ByVal Value As Layout)
                ' Assigning Nothing is allowed; both render paths then fall back to the default
                ' table.
                _layout = Value
            End Set
        End Property

        ''' <summary>
        ''' The text displayed when the spell check finishes with no spelling errors.
        ''' </summary>
        <PersistenceMode(PersistenceMode.Attribute)> _
         <Category("Appearance-Text")> _
         <Description("The text displayed when the spell check finishes with no spelling errors.")> _
         <NotifyParentProperty(True)> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         Public Property NoErrorsText() As String
            Get
                Return _noErrorsText
            End Get
            Set(ByVal Value As String)
                ' Translated through CultureText in updateUIText and shown only when
                ' ShowNoErrorsMessage stays true.
                _noErrorsText = Value
            End Set
        End Property

        ''' <summary>
        ''' The URL of the stylesheet to use in the preview pane.
        ''' </summary>
        <PersistenceMode(PersistenceMode.Attribute)> _
         <Category("Appearance")> _
             <Description("The URL of the stylesheet to use in the preview pane.")> _
             <NotifyParentProperty(True)> _
             <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property PreviewPaneCSSLinkURL() As String

            Get
                Return _cssLinkURL
            End Get
            Set(ByVal Value As String)
                _cssLinkURL = Value
                ' The tag is built from the URL without quotes around the href value. It only
                ' reaches the page through updateUIText, which runs during rendering.
                _cssLink = "<link rel=stylesheet href=" & _cssLinkURL + " type=text/css>"
            End Set
        End Property


        ''' <summary>
        ''' The 'preview pane' style, this defines the style of the inner frame that shows the document preview during spell checking. This is an extension of the Style class.
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
        <Category("Appearance")> _
        <Description("The 'preview pane' style, this defines the style of the inner frame that shows the document preview during spell checking. This is an extension of the Style class.")> _
        <NotifyParentProperty(True)> _
          <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
          Public ReadOnly Property PreviewPaneStyle() As PreviewPaneStyle
            Get
                Return _previewPaneStyle
            End Get
        End Property

        ''' <summary>
        ''' Script filter level; 0=none 15=all. Whether to filter scripting elements from the preview pane and at what level.
        ''' </summary>
        <PersistenceMode(PersistenceMode.Attribute)> _
          <Browsable(True)> _
          <NotifyParentProperty(False)> _
          <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
          <Description("Script filter level; 0=none 15=all. Whether to filter scripting elements from the preview pane and at what level.")> _
          <Category("Behavior")> _
        Public Property ScriptFilterLevel() As Integer 'Whether to filter scripting from text (value between 0 and 15)
            Get
                Return Me._scriptFilterLevel
            End Get
            Set(ByVal Value As Integer)
                ' No range check here. The value goes straight into the main body script built by
                ' updateUIText.
                Me._scriptFilterLevel = Value
            End Set
        End Property



        ''' <summary>
        ''' Whether to run in SSL friendly mode.  Requires a file called 'blank.html' in the same folder as the RapidSpell checker page  
        ''' </summary>
        <Category("Behavior")> _
        <Browsable(True)> _
        <PersistenceMode(PersistenceMode.Attribute)> _
        <NotifyParentProperty(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <Description("Whether to run in SSL friendly mode.  Requires a file called 'blank.html' in the same folder as the RapidSpell checker page  ")> _
        Public Property SSLFriendly() As Boolean
            Get
                Return Me._sslFriendly
            End Get
            Set(ByVal Value As Boolean)
                ' Takes effect only when subdomain mode is off. It then sets each iframe's src to
                ' sslFriendlyPage.
                Me._sslFriendly = Value
            End Set
        End Property

        ''' <summary>
        ''' Suggestions list box where suggestions are shown to the user.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" Suggestions list box where suggestions are shown to the user.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property SuggestionsBox() As RSSelect
            Get
                ' DoRender adds the localized "No Suggestions." item to this list through
                ' updateUIText.
                Return _suggestionsBox
            End Get
        End Property


        ''' <summary>
        ''' Suggestions box label.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
         <Category("Appearance")> _
         <Description(" Suggestions box label.  ")> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         <NotifyParentProperty(True)> _
         Public ReadOnly Property SuggestionsLabel() As RSLabel
            Get
                Return _suggestionsLabel
            End Get
        End Property


        ''' <summary>
        ''' The 'undo' button.  
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty)> _
            <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
            <NotifyParentProperty(True)> _
            <Category("Appearance")> _
            <Description(" The 'undo' button.  ")> _
           Public ReadOnly Property UndoButton() As RSButton
            Get
                ' Its Visible flag is overwritten on each DoRender from the posted EnableUndo
                ' value, which defaults to False.
                Return _undoButton
            End Get
        End Property


        Public Property UserDictionary() As UserDictionary
            Get
                Return _userDictionary
            End Get
            Set(ByVal value As UserDictionary)
                ' When valid, this object replaces any file named by UserDictionaryFile, in both
                ' the check path and the add-word path.
                _userDictionary = value
            End Set
        End Property

#End Region 'Property Accessors
    End Class
End Namespace
