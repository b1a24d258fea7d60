Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Collections.Specialized
Imports System.IO
Imports System.ComponentModel.Design
Imports MimeVex.Web.UI

Namespace RapidSpell
  ''' <summary>
  ''' Renders a spell-check response instead of visible UI. Render reads the request, then either
  ''' adds a word to a user dictionary or checks the submitted text. In the check case it writes the
  ''' text back with every error wrapped in a span that opens a suggestions menu on the client.
  ''' </summary>
  <ToolboxData("<{0}:RapidSpellWInlineHelper runat=server></{0}:RapidSpellWInlineHelper>"), _
   Designer(GetType(MimeVex.RapidSpell.Design.RapidSpellWInlineHelperDesigner)), _
   ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.RapidSpellWInlineHelper.bmp")> _
  Public Class RapidSpellWInlineHelper
    Inherits System.Web.UI.WebControls.WebControl
#Region "Properties"

    ''' <summary>
    ''' Applied to the engine's ShareDictionary on each check, but only when the engine is a
    ''' RapidSpellChecker.
    ''' </summary>
    <Browsable(True)> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    <Description("Whether to cache the main dictionary, this will result in large performance gains.  WARNING, do not do this if using more than one dictionary across the application.")> _
    <Category("Behavior")> _
    <NotifyParentProperty(False)> _
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property CacheDictionary() As Boolean
      Get
        Return _cacheDictionary
      End Get
      Set(ByVal value As Boolean)
        _cacheDictionary = value
      End Set
    End Property
    Private _cacheDictionary As Boolean = False

    ''' <summary>
    ''' When the value is "iframe", the result is wrapped in a script that calls parent._rsCallBack.
    ''' Any other value taken from the "resp" key makes the control write plain divs instead.
    ''' </summary>
    Private _ResponseType As String = "iframe"

#Region "activation Properties"
    <PersistenceMode(PersistenceMode.Attribute)> _
    <Description("How the user will activate the suggestions menu.")> _
    <Category("Behavior")> _
    <NotifyParentProperty(True)> _
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property SuggestionMenuActivation() As SuggestionMenuActivationType
      Get
        Return _suggestionMenuActivation
      End Get
      Set(ByVal value As SuggestionMenuActivationType)
        _suggestionMenuActivation = value
      End Set
    End Property

    ''' <summary>
    ''' Chooses the client event that opens the menu: onmouseup for SingleClick, and ondblclick for
    ''' anything else.
    ''' </summary>
    Private _suggestionMenuActivation As SuggestionMenuActivationType = SuggestionMenuActivationType.SingleClick

#End Region

#Region "CheckerEngine Properies"
    ''' <summary>
    ''' These fields hold defaults that are used when a request omits a key, and ReadConfigValues
    ''' overwrites them from the request. suggestionsMethod, dictFile and userDictionaryFile are
    ''' reassigned unconditionally, so they become Nothing when their key is absent.
    ''' </summary>
    Private userDictionaryFile As String = Nothing

    ' Declare properties with default values
    Private suggestionsMethod As String = "HASHING_SUGGESTIONS"
    Private dictFile As String = Nothing
    Private includeUserDictionaryInSuggestions As Boolean = False
    Private ignoreCapitalizedWords As Boolean = False
    Private ignoreWordsWithDigits As Boolean = False
    Private ignoreXML As Boolean = False
    Private lookIntoHyphenatedText As Boolean = True
    ''' <summary>
    ''' The default of -1 is never passed on, because only values above 1 reach the engine.
    ''' </summary>
    Private considerationRange As Integer = -1
    Private separateHyphenWords As Boolean = False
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
    Private guiLanguage As LanguageType = LanguageType.ENGLISH
    Private languageParser As LanguageType = LanguageType.ENGLISH
#End Region

#Region "CheckerEngine"

    Private _checkerEngine As ICheckerEngine = Nothing
    ''' <summary>
    ''' On first access it creates a RapidSpellChecker from lk, unless a caller has already set
    ''' another engine. All configuration and checking in this class goes through this property.
    ''' </summary>
    Public Property CheckerEngine() As ICheckerEngine
      Get
        If _checkerEngine Is Nothing Then
          _checkerEngine = New RapidSpellChecker(lk)
        End If
        Return _checkerEngine
      End Get
      Set(ByVal value As ICheckerEngine)
        _checkerEngine = value
      End Set
    End Property
#End Region

    Private _userDictionary As UserDictionary = Nothing

    Private lk As String = "RAPIDSPELL_LICENSE_KEY"

#End Region

    ''' <summary>
    ''' A one-entry suggestion list used for duplicate-word errors. It is cleared and refilled
    ''' before each check.
    ''' </summary>
    Dim removeDuplicateWordSuggestion As New ArrayList(1)

#Region "RESPONSE METHODS"
    ''' <summary>
    ''' Linear scan that returns True as soon as c occurs anywhere in b.
    ''' </summary>
    Private Function contains(ByVal b As StringBuilder, ByVal c As Char) As Boolean
      For i As Integer = 0 To b.Length - 1
        If c = b(i) Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Applies the request's settings to the engine and runs the check. It then walks the bad words
    ''' in order, copying the text between them and wrapping each bad word in a menu span. The
    ''' finished markup is written in the format chosen by _ResponseType.
    ''' </summary>
    Private Sub WriteCheckResults(ByVal output As HtmlTextWriter, ByVal submittedData As NameValueCollection)
      Try
        Dim textToCheck As String = submittedData("textToCheck")
        Dim currentWord As BadWord
        Dim part As String
        Dim onEvent As String

        If TypeOf CheckerEngine Is RapidSpellChecker Then
          CType(CheckerEngine, RapidSpellChecker).ShareDictionary = Me._cacheDictionary
        End If
        ' Settings must reach the engine before IgnoreAll and Check, because both depend on the
        ' configured engine.
        ReadConfigValues(submittedData)
        If submittedData("IAW") IsNot Nothing AndAlso submittedData("IAW") <> "" Then
          ' IAW is a pipe-separated list. For example, "foo|bar" leads to IgnoreAll("foo") and
          ' then IgnoreAll("bar").
          Dim ignoreAllWords() As String = submittedData("IAW").Split("|"c)
          For Each ignoreAllWord As String In ignoreAllWords
            CheckerEngine.IgnoreAll(ignoreAllWord)
          Next
        End If
        removeDuplicateWordSuggestion.Clear()
        removeDuplicateWordSuggestion.Add("#Remove duplicate word")
        CheckerEngine.Check(textToCheck)

        Dim xl As New StringBuilder("")
        Dim maxSuggestions As Integer = 8
        ' i marks the end of the last text already copied, so each slice runs from i up to the
        ' next error.
        Dim i As Integer = 0
        Dim numberOfErrors As Integer = 0
        If SuggestionMenuActivation = SuggestionMenuActivationType.SingleClick Then
          onEvent = "onmouseup"
        Else
          onEvent = "ondblclick"
        End If
        currentWord = CheckerEngine.NextBadWord
        Do While Not currentWord Is Nothing

          numberOfErrors += 1
          If currentWord.Reason = BadWord.REASON_DUPLICATE Then
            ' For a duplicate, the start moves back one character so that the character before the
            ' repeated word lands inside the span. With "the the", the second "the" starts at 4;
            ' the start becomes 3, the slice is "the", and the span holds " " followed by "the".
            currentWord.StartPosition -= 1
          End If
          If Me.ignoreXML = True Then
            part = textToCheck.Substring(i, currentWord.StartPosition - i)
          Else
            ' Outside XML mode the text is HTML-escaped. The & replacement comes first so that the
            ' entities added afterwards are not escaped a second time.
            part = textToCheck.Substring(i, currentWord.StartPosition - i).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
          End If

          xl.Append(part)
          i = currentWord.EndPosition
          xl.Append("<span class=rs_err_hl " + onEvent + "=""rsw_showMenu([")

          Dim suggestions As ArrayList
          If currentWord.Reason = BadWord.REASON_DUPLICATE Then
            suggestions = Me.removeDuplicateWordSuggestion
          Else
            suggestions = CheckerEngine.FindSuggestions
          End If
          ' At most eight suggestions are emitted. A comma follows each one except the last one
          ' shown. With 10 suggestions, commas follow j=0 through 6 and stop at j=7. With 3
          ' suggestions, commas follow j=0 and 1.
          Dim maxS As Integer = Math.Min(maxSuggestions, suggestions.Count)
          Dim j As Integer = 0
          Do While j < maxS
            ' Apostrophes become ^apos^ so they cannot close the single-quoted JavaScript string.
            xl.Append("'" + CType(suggestions(j), String).Replace("'", "^apos^") + "'")
            If j < suggestions.Count - 1 AndAlso j <> maxSuggestions - 1 Then
              xl.Append(",")
            End If
            j += 1
          Loop
          xl.Append("],this,event)"">")
          If currentWord.Reason = BadWord.REASON_DUPLICATE Then
            xl.Append(textToCheck(currentWord.StartPosition))
          End If
          xl.Append(currentWord.Word)


          xl.Append("</span>")
          currentWord = CheckerEngine.NextBadWord
        Loop
        If Me.ignoreXML Then
          ' Copies the text after the last error. When there are no errors, this copies the whole
          ' input.
          part = textToCheck.Substring(i, textToCheck.Length - i)
        Else
          part = textToCheck.Substring(i, textToCheck.Length - i).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
        End If
        xl.Append(part)
        If Me._ResponseType = "iframe" Then
          ' The backslash is escaped first so that the backslashes added for quotes and line
          ' breaks are not doubled. The result can then sit inside a double-quoted JavaScript
          ' string.
          xl.Replace("\", "\\")
          xl.Replace("""", "\""")
          xl.Replace(vbCr, "\r")
          xl.Replace(vbLf, "\n")


          output.Write("<script type=""text/javascript"">parent._rsCallBack(""" + xl.ToString + """, " + CStr(numberOfErrors) + ");</script>")

        Else
          output.Write("<div id='resultContent'>" + xl.ToString + "</div><div id='numberOfErrors'>" + CStr(numberOfErrors) + "</div>")
        End If
      Catch ex As Exception
        ' The error path writes a div, shows an alert, and calls the client callback with an empty
        ' result and 0 errors, so the page is not left waiting.
        Dim errorMessage As String = "An error occurred in RapidSpell; " + ex.Message.Replace("\", "\\")
        output.WriteLine("<div id='errorContent'>" + HttpUtility.HtmlEncode(errorMessage) + "</div>")
        output.Write("<script>alert('" + HttpUtility.HtmlEncode(errorMessage).Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") + "');parent._rsCallBack("""", 0);</script>")
      End Try
    End Sub

    ''' <summary>
    ''' Requires UserDictionaryFile in the request and resolves it against the application with
    ''' Globals.appFilePath before adding the word. A missing value or any failure is reported with
    ''' a div and an alert.
    ''' </summary>
    Private Sub AddWord(ByVal word As String, ByVal output As HtmlTextWriter, ByVal submittedData As NameValueCollection)
      Dim userDictionaryFile As String
      Try
        userDictionaryFile = submittedData("UserDictionaryFile")
        Select Case userDictionaryFile
          Case Nothing, ""
            Throw New Exception("A user dictionary file was not specified in the UserDictionaryFile property.")
        End Select
        CheckerEngine.SetUserDictionary(Globals.appFilePath(Me.Page, userDictionaryFile))
        CheckerEngine.AddWord(word)
      Catch ex As Exception
        Dim errorMessage As String = "An error occurred on the server whilst adding to the user dictionary: " + ex.Message.Replace("\", "\\")
        output.WriteLine("<div id='errorContent'>" + HttpUtility.HtmlEncode(errorMessage) + "</div>")
        output.WriteLine("<script>alert('" + HttpUtility.HtmlEncode(errorMessage).Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") + "')</script>")
      End Try
    End Sub
#End Region

    Private Function ReadRequestInfo(ByVal req As HttpRequest) As NameValueCollection
      ' Form or query data is used as it is when it carries textToCheck or action. Otherwise the
      ' body is read as XML.
      If Me.Page.Request.Params("textToCheck") IsNot Nothing OrElse Me.Page.Request.Params("action") IsNot Nothing Then
        Return Me.Page.Request.Params
      End If
      Try
        Dim xmlChunkFromServer As String
        Dim data As New NameValueCollection(20)
        Using str As New StreamReader(Me.Page.Request.InputStream)
          xmlChunkFromServer = str.ReadToEnd
        End Using
        Dim doc As New System.Xml.XmlDocument
        ' With no resolver, the parser does not fetch external resources that the document refers
        ' to.
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlChunkFromServer)
        ' Each child of the root element becomes a name/value pair. For example,
        ' <r><textToCheck>teh</textToCheck></r> gives textToCheck="teh".
        For Each node As System.Xml.XmlNode In doc.DocumentElement.ChildNodes
          data.Add(node.Name, node.InnerText)
        Next
        Return data
      Catch ex As Exception
        Throw New Exception("An error occurred reading the XML chunk sent from the client.", ex)
      End Try
    End Function

    ''' <summary>
    ''' Copies request settings into the fields and the engine. Boolean keys are true only when they
    ''' equal "true" in any letter case; any other present value gives False, and an absent key
    ''' keeps the field's current value.
    ''' </summary>
    Private Sub ReadConfigValues(ByVal requestData As NameValueCollection)
      If requestData("V2Parser") IsNot Nothing Then
        Me.v2Parser = requestData("V2Parser").ToLower.Equals("true")
      End If
      Me.CheckerEngine.V2Parser = Me.v2Parser

      ' 2) Get dictFile value and see if it is Not Nothing AND its length is > 0. If not the case do nothing. If it has a value set it into checkerEngine
      dictFile = requestData("DictFile")
      If Not dictFile Is Nothing AndAlso Not dictFile.Equals("") Then
        CheckerEngine.DictFilePath = Globals.appFilePath(Me.Page, dictFile)
      End If


      userDictionaryFile = requestData("UserDictionaryFile")

      If userDictionaryFile Is Nothing Then
        userDictionaryFile = ""
      End If
      If (Not userDictionaryFile.Equals("")) Then
        CheckerEngine.SetUserDictionary(Globals.appFilePath(Me.Page, userDictionaryFile))
      End If
      ' This runs after the file-based dictionary is set, so a valid _userDictionary takes
      ' precedence over it.
      If (Not _userDictionary Is Nothing AndAlso _userDictionary.IsValid) Then
        CheckerEngine.SetUserDictionary(Me._userDictionary)
      End If

      suggestionsMethod = requestData("SuggestionsMethod")
      ' Only the exact text "PHONETIC_SUGGESTIONS" selects phonetic suggestions; anything else,
      ' including a missing key, selects hashing.
      If (suggestionsMethod IsNot Nothing) AndAlso suggestionsMethod.Equals("PHONETIC_SUGGESTIONS") Then
        CheckerEngine.SetSuggestionsMethod(RapidSpellChecker.PHONETIC_SUGGESTIONS)
      Else
        CheckerEngine.SetSuggestionsMethod(RapidSpellChecker.HASHING_SUGGESTIONS)
      End If

      If requestData("IgnoreCapitalizedWords") IsNot Nothing Then
        ignoreCapitalizedWords = requestData("IgnoreCapitalizedWords").ToLower.Equals("true")
      End If

      CheckerEngine.SetIgnoreCapitalizedWords(ignoreCapitalizedWords)

      If requestData("IgnoreXML") IsNot Nothing Then
        ignoreXML = requestData("IgnoreXML").ToLower.Equals("true")
      End If
      Me.CheckerEngine.IgnoreXML = Me.ignoreXML


      If requestData("LookIntoHyphenatedText") IsNot Nothing Then
        lookIntoHyphenatedText = requestData("LookIntoHyphenatedText").ToLower.Equals("true")
      End If
      Me.CheckerEngine.LookIntoHyphenatedText = Me.lookIntoHyphenatedText
      If Not requestData("InterfaceObject") Is Nothing Then
        interfaceObject = requestData("InterfaceObject")
      End If
      If Not requestData("GuiLanguage") Is Nothing AndAlso Not requestData("GuiLanguage").Equals("") Then
        ' Enum.Parse is case-sensitive here and throws on an unknown name, and the exception
        ' reaches the caller's catch.
        guiLanguage = [Enum].Parse(LanguageType.ENGLISH.GetType, requestData("GuiLanguage"))
      End If

      If Not requestData("LanguageParser") Is Nothing AndAlso Not requestData("LanguageParser").Equals("") Then
        languageParser = [Enum].Parse(LanguageType.ENGLISH.GetType, requestData("LanguageParser"))
      End If
      CheckerEngine.LanguageParser = languageParser

      If Not requestData("ConsiderationRange") Is Nothing Then
        ' Short.Parse throws on text that is not numeric or that lies outside the Short range.
        considerationRange = Short.Parse(requestData("ConsiderationRange"))
      End If
      ' Values of 1 or less leave the engine's current range as it is.
      If considerationRange > 1 Then
        CheckerEngine.SetConsiderationRange(considerationRange)
      End If

      If requestData("SeparateHyphenWords") IsNot Nothing Then
        separateHyphenWords = requestData("SeparateHyphenWords").ToLower.Equals("true")
      End If
      CheckerEngine.SetSeparateHyphenWords(separateHyphenWords)

      If requestData("ShowFinishedMessage") IsNot Nothing Then
        showFinishedMessage = requestData("ShowFinishedMessage").ToLower.Equals("true")
      End If
      If requestData("ShowNoErrorsMessage") IsNot Nothing Then
        showNoErrorsMessage = requestData("ShowNoErrorsMessage").ToLower.Equals("true")
      End If
      If requestData("SuggestSplitWords") IsNot Nothing Then
        suggestSplitWords = requestData("SuggestSplitWords").ToLower.Equals("true")
      End If
      CheckerEngine.SuggestSplitWords = Me.suggestSplitWords
      If Not requestData("CheckCompoundWords") Is Nothing Then
        checkCompoundWords = requestData("CheckCompoundWords").ToLower.Equals("true")
      End If
      CheckerEngine.CheckCompoundWords = Me.checkCompoundWords

      If Not requestData("FinishClosesWindow") Is Nothing Then
        finishClosesWindow = requestData("FinishClosesWindow").ToLower.Equals("true")
      End If

      If Not requestData("InformFinishListenerOfState") Is Nothing Then
        informFinishListenerOfState = requestData("InformFinishListenerOfState").ToLower.Equals("true")
      End If

      If Not requestData("WarnDuplicates") Is Nothing Then
        warnDuplicates = requestData("WarnDuplicates").ToLower.Equals("true")
      End If
      CheckerEngine.WarnDuplicates = Me.warnDuplicates

      If Not requestData("IgnoreWordsWithDigits") Is Nothing Then
        ignoreWordsWithDigits = requestData("IgnoreWordsWithDigits").ToLower.Equals("true")
      End If
      CheckerEngine.IgnoreWordsWithDigits = Me.ignoreWordsWithDigits

      If (Not requestData("IncludeUserDictionaryInSuggestions") Is Nothing) Then
        includeUserDictionaryInSuggestions = requestData("IncludeUserDictionaryInSuggestions").ToLower.Equals("true")
      End If
      CheckerEngine.SetIncludeUserDictionaryInSuggestions(includeUserDictionaryInSuggestions)

      If Not requestData("IgnoreURLsAndEmailAddresses") Is Nothing Then
        ignoreURLsAndEmailAddresses = requestData("IgnoreURLsAndEmailAddresses").ToLower.Equals("true")
      End If
      CheckerEngine.IgnoreURLsAndEmailAddresses = Me.ignoreURLsAndEmailAddresses

      If requestData("resp") IsNot Nothing Then
        ' The value is lower-cased, so "IFRAME" still selects the iframe format.
        _ResponseType = requestData("resp").ToLower()
      End If

      If Not requestData("AllowMixedCase") Is Nothing Then
        allowMixedCase = requestData("AllowMixedCase").ToLower.Equals("true")
      End If
      CheckerEngine.AllowMixedCase = Me.allowMixedCase

    End Sub

    ''' <summary>
    ''' Takes the place of normal rendering. action=add goes to AddWord and stops there; every other
    ''' request is a check. The outer catch covers failures such as unreadable XML from
    ''' ReadRequestInfo.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
      Try
        Dim requestData As NameValueCollection = ReadRequestInfo(Page.Request)
        If requestData("action") IsNot Nothing AndAlso requestData("action") = "add" Then
          AddWord(requestData("w"), output, requestData)
          Return
        End If
        WriteCheckResults(output, requestData)
      Catch ex As Exception
        output.Write("<script>alert('An error occurred in RapidSpell; " + ex.Message.Replace("\", "\\") + "');parent._rsCallBack("""", 0);</script>")
      End Try
    End Sub

  End Class
End Namespace
