' Adds in-page spell checking to a text box that sits beside this control under the same parent,
' and can also act as a page validator. The control holds the checker and UI settings as
' properties. OnInit registers the shared scripts, a hidden iframe and the button-state script
' once per page, then adds the control to the page validators. OnPreRender works out the client
' IDs and builds the configuration literal. RenderContents then writes a hidden "has run" field, a
' script block that creates and configures a client-side SpellChecker object pointed at the helper
' page, and the launch button. On postback, Validate reads that hidden field and, if the client
' check never ran, checks the text on the server through CheckTextBoxForErrors.
Imports System
Imports System.Web
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.ComponentModel.Design
Imports MimeVex.RapidSpell.Design
Imports System.Reflection

Namespace RapidSpell

''' <summary>
''' Implementing IValidator lets the page's validation pass call Validate. Implementing
''' INamingContainer prefixes the child IDs (the button and the HAS_RUN field) with this control's
''' ID, so several instances on one page get distinct client IDs.
''' </summary>
<DefaultProperty("TextComponentID"), ToolboxData("<{0}:RapidSpellWInline runat=server></{0}:RapidSpellWInline>")> _
<Designer(GetType(RapidSpellWInlineDesigner))> _
<ToolboxBitmap(GetType(Web.UI.WebControl), "Ico.RapidSpellWInline.bmp")> _
Public Class RapidSpellWInline
   Inherits WebControl
   Implements IValidator
   Implements INamingContainer

#Region "private attributes"
   Private _addMenuText As String
   Private _allowMixedCase As Boolean
   Private _autoLaunchWhenTextInvalid As Boolean
   ''' <summary>
   ''' Created in the constructor so that the ButtonText and TabIndex setters can write to it at any
   ''' time, even before the control joins a page.
   ''' </summary>
   Private _button As RSButton
   Private _buttonText As String
   Private _buttonTextSpellChecking As String
   Private _buttonTextSpellMode As String
   Private _ChangeAllText As String
   Private _checkCompoundWords As Boolean
   ''' <summary>
   ''' Holds the client configuration literal. It is empty until OnPreRender fills it, and DoRender
   ''' writes it out unchanged, so the render must come after PreRender.
   ''' </summary>
   Private _config As String
   ''' <summary>
   ''' The constructor sets -1. The value is stored without checks and reaches the client config as
   ''' the quoted text '-1'.
   ''' </summary>
   Private _considerationRange As Integer
   Private _dictFile As String
   Private _doubleClickSwitchesMode As Boolean = True
   Private _editMenuText As String
   Private _enterStaticSpellCheckListener As String
   Private _finishedListener As String
   Private _guiLanguage As LanguageType
   Private _ignoreAllMenuText As String
   Private _ignoreCapitalizedWords As Boolean
   Private _ignoreURLsAndEmailAddresses As Boolean
   Private _ignoreWordsWithDigits As Boolean
   Private _ignoreXML As Boolean
   Private _includeUserDictionaryInSuggestions As Boolean
   Private _languageParser As LanguageType
   Private _leaveStaticSpellCheckListener As String
   Private _lookIntoHyphenatedText As Boolean
   Private _noSpellErrorsText As String
   Private _noSuggestionsMenuText As String
   Private _RapidSpellWInlineHelperPage As String
   Private _removeDuplicateMenuText As String
   ''' <summary>
   ''' A count of seconds. DoRender emits it as a quoted string for the client object's
   ''' responseTimeout.
   ''' </summary>
   Private _responseTimeout As Integer = 20
   Private _responseTimeoutMessage As String = "Sorry the server has failed to respond to the spell check request.  Please check the URL set in the RapidSpellWInlineHelperPage property in the RapidSpellWInlineHelper ctrl."
   ''' <summary>
   ''' Nothing means standalone mode. Once the setter has received any other value it forces several
   ''' related fields, and AutoLaunchWhenTextInvalid and FinishedListener then refuse changes while
   ''' the value is non-empty.
   ''' </summary>
   Private _rsMultipleID As String
   Private _showButton As Boolean
   Private _ShowChangeAllItem As Boolean
   Private _showNoErrorsMessage As Boolean
   Private _sslFriendlyPage As String
   Private _suggestionsMethod As String
   Private _suggestSplitWords As Boolean
   Private _tabIndex As Short
   Private _textComponentID As String
   Private _userDictionaryFile As String
   Private _UseXMLHTTPWhenAvailable As Boolean = True
   Private _v2Parser As Boolean
   Private _validator As Boolean
   Private _validatorErrorMessage As String
   ''' <summary>
   ''' Starts true and is rewritten only by Validate or by direct assignment to IsValid. DoRender
   ''' reads it to decide whether to auto-launch the check.
   ''' </summary>
   Private _validatorIsValid As Boolean
   Private _warnDuplicates As Boolean
   ''' <summary>
   ''' Cached in OnPreRender, once the naming hierarchy is final, and passed to the client object as
   ''' buttonID.
   ''' </summary>
   Private buttonClientID As String
   Private _changeButtonTextWithState As Boolean
   ''' <summary>
   ''' The name of the global JavaScript variable for this instance, built from ClientID in
   ''' OnPreRender.
   ''' </summary>
   Private jsObject As String
   Private _separateHyphenWords As Boolean
   ''' <summary>
   ''' The resolved client ID of the target text box. It is set in OnPreRender and used by DoRender
   ''' and RenderEndTag.
   ''' </summary>
   Private textBoxClientID As String
   Private _textComponentInterface As TextComponentInterfaceType
   ''' <summary>
   ''' A posted hidden field whose client ID is handed to the script as hasRunFieldID. Validate
   ''' treats its posted value "false" as meaning that no spell check ran in the browser.
   ''' </summary>
   Private validationRun As HtmlControls.HtmlInputHidden
#End Region

#Region "constructors"
   ''' <summary>
   ''' Sets every default explicitly and builds the two child controls here rather than in
   ''' CreateChildControls, so they exist before any property setter or lifecycle event runs.
   ''' </summary>
   Sub New()
      _addMenuText = "Add"
      _allowMixedCase = False
      _autoLaunchWhenTextInvalid = False
      _buttonText = "Spell Check"
      _buttonTextSpellMode = "Resume Editing"
      _buttonTextSpellChecking = "Checking..."
      _ChangeAllText = "All"
      _changeButtonTextWithState = True
      _checkCompoundWords = False
      _config = ""
      _considerationRange = -1
      _dictFile = ""
      _editMenuText = "Edit..."
      _enterStaticSpellCheckListener = ""
      _finishedListener = ""
      _guiLanguage = LanguageType.ENGLISH
      _ignoreAllMenuText = "Ignore All"
      _ignoreCapitalizedWords = False
      _ignoreURLsAndEmailAddresses = True
      _ignoreWordsWithDigits = True
      _ignoreXML = False
      _includeUserDictionaryInSuggestions = True
      _languageParser = LanguageType.ENGLISH
      _leaveStaticSpellCheckListener = ""
      _lookIntoHyphenatedText = True
      _noSpellErrorsText = "No Spelling Errors In Text."
      _noSuggestionsMenuText = "No suggestions"
      _RapidSpellWInlineHelperPage = ""
      _removeDuplicateMenuText = "Remove duplicate word"
      _rsMultipleID = Nothing
      _separateHyphenWords = False
      _showButton = True
      _showNoErrorsMessage = True
      _ShowChangeAllItem = False
      _sslFriendlyPage = ""
      _suggestionsMethod = "HASHING_SUGGESTIONS"
      _suggestSplitWords = True
      _tabIndex = 0
      _textComponentID = ""
      _userDictionaryFile = ""
      _v2Parser = True
      _validator = False
      _validatorErrorMessage = "There are spelling errors and spell check hasn't been run."
      _validatorIsValid = True
      _warnDuplicates = True
      ' Created before the child wiring below. Its ID is fixed so the client ID follows the
      ' naming-container prefix pattern.
      validationRun = New HtmlControls.HtmlInputHidden

      _button = New RSButton("button")
      ' Keeps the button caption in step with the starting text. Later changes flow through the
      ' ButtonText setter.
      _button.Value = _buttonText
      Me.Controls.Add(_button)

      ' With INamingContainer the rendered ID becomes this control's client ID plus "_HAS_RUN",
      ' which differs for each instance.
      validationRun.ID = "HAS_RUN"
      Me.Controls.Add(validationRun)
      ' The initial "false" is what Validate checks for. If the client never changes the field, a
      ' postback causes a server-side check.
      validationRun.Value = "false"
   End Sub
#End Region

#Region "externally exposed properties, browsable ones first."
   ''' <summary>
   ''' The control for manually launching the spell checker.
   ''' </summary>
   <Category("Appearance"), _
    PersistenceMode(PersistenceMode.InnerProperty), _
    NotifyParentProperty(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    Description("The check spelling button.")> _
   Public ReadOnly Property Button() As RSButton
      Get
         Return _button
      End Get
   End Property

   ''' <summary>
   ''' [Overrides the inherited property.] Always false, as the client-side code holds all the state.  The required state properties must be set in code every time the control renders.
   ''' </summary>
   Public Overrides Property EnableViewState() As Boolean
      Get
         ' The getter ignores whatever the setter passed to the base class. The control therefore
         ' keeps no view state, and every setting must be reapplied on each request before
         ' rendering.
         Return False
      End Get
      Set(ByVal Value As Boolean)
         MyBase.EnableViewState = Value
      End Set
   End Property
#End Region

#Region "externally exposed properties"
   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The text used for the Add menu item."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property AddMenuText() As String
      Get
         Return _addMenuText
      End Get
      Set(ByVal Value As String)
         _addMenuText = Value
      End Set
   End Property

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

   <Category("Validator"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to start the spell check automatically when Validator==true and text has errors.  See same in RapidSpellWebMultiple also."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property AutoLaunchWhenTextInvalid() As Boolean
      Get
         Return _autoLaunchWhenTextInvalid
      End Get
      Set(ByVal Value As Boolean)
         ' An empty string counts as standalone, the same as Nothing. In multiple mode, assigning
         ' the current value is accepted so repeated markup doesn't fail. Because the RSMultipleID
         ' setter forces this value to False, only False is accepted afterwards. For example, with
         ' RSMultipleID="m1", assigning True throws and assigning False passes.
         If RSMultipleID = Nothing OrElse RSMultipleID = "" Then
            _autoLaunchWhenTextInvalid = Value
         Else
            If _autoLaunchWhenTextInvalid <> Value Then
               Throw New InvalidOperationException("Cannot change this property while in multiple mode, see property of same name in RapidSpellWebMultiple control.")
            End If
         End If
      End Set
   End Property


   <Category("Appearance"), _
  PersistenceMode(PersistenceMode.Attribute), _
  NotifyParentProperty(True), _
  Description("The start text used for the button."), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ButtonText() As String
      Get
         Return _buttonText
      End Get
      Set(ByVal Value As String)
         _buttonText = Value
         ' The rendered button's Value is updated straight away. updateUIText reaches this setter
         ' through TypeDescriptor, so a language change also relabels the button.
         _button.Value = _buttonText
      End Set
   End Property

   <Category("Appearance"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("The text used for the button while it is transitioning to 'spell mode'."), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ButtonTextSpellChecking() As String
      Get
         Return _buttonTextSpellChecking
      End Get
      Set(ByVal Value As String)
         _buttonTextSpellChecking = Value
      End Set
   End Property

   <Category("Appearance"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("The text used for the button while it is in 'spell mode'."), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ButtonTextSpellMode() As String
      Get
         Return _buttonTextSpellMode
      End Get
      Set(ByVal Value As String)
         _buttonTextSpellMode = Value
      End Set
   End Property

   <Category("Appearance"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("The text used for the Change All sub menu item (only shown if ShowChangeAllItem == true)"), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
Public Property ChangeAllText() As String
      Get
         Return _ChangeAllText
      End Get
      Set(ByVal Value As String)
         _ChangeAllText = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to change the button state/text when in spell check mode."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ChangeButtonTextWithState() As Boolean
      Get
         Return _changeButtonTextWithState
      End Get
      Set(ByVal Value As Boolean)
         _changeButtonTextWithState = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to check for compound words, setting this to true is essential for languages such as German which allow for compound words. Setting this to true will degrade lookup performance by a maximum of approx. 100[1-1/n] percent (where n is the number of letters in the word) for misspelt words.  There is no preformance degredation for correctly spelt words.  On average for texts with mostly correctly spelt words the performance degredation for the Check method is roughly 25%"), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property CheckCompoundWords() As Boolean
      Get
         Return _checkCompoundWords
      End Get
      Set(ByVal Value As Boolean)
         _checkCompoundWords = Value
      End Set
   End Property

   ''' <summary>
   ''' Passed only into the client config. CheckTextBoxForErrors does not copy it to the engine.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The size factor for words to consider for suggestions, lower values are faster but consider less words for suggestions. Default is 80.  If w <= 1 this method won't do anyting."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ConsiderationRange() As Integer
      Get
         Return _considerationRange
      End Get
      Set(ByVal Value As Integer)
         _considerationRange = Value
      End Set
   End Property

   ''' <summary>
   ''' Used by the server check only when non-empty, so the engine otherwise keeps its own
   ''' dictionary. OnPreRender doubles each backslash for the script, so "C:\d\en.dict" becomes
   ''' 'C:\\d\\en.dict'.
   ''' </summary>
   <Bindable(True), _
      Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("(Optional) main dictionary (.dict) file on the server. This should be an absolute path."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property DictFile() As String
      Get
         Return _dictFile
      End Get
      Set(ByVal Value As String)
         _dictFile = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to change a static text box from checking to editing on double-click."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property DoubleClickSwitchesMode() As Boolean
      Get
         Return _doubleClickSwitchesMode
      End Get
      Set(ByVal Value As Boolean)
         _doubleClickSwitchesMode = Value
      End Set
   End Property


   <Category("Appearance"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("The text used for the Edit... menu item."), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property EditMenuText() As String
      Get
         Return _editMenuText
      End Get
      Set(ByVal Value As String)
         _editMenuText = Value
      End Set
   End Property

   <Category("Client Scripting"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("[Optional] The name of a JavaScript function (without brackets) that should be called when the text box is overlayed with the static spell check layer."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property EnterStaticSpellCheckListener() As String
      Get
         Return _enterStaticSpellCheckListener
      End Get
      Set(ByVal Value As String)
         _enterStaticSpellCheckListener = Value
      End Set
    End Property

   <Category("Validator"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The error message to show the user when validation fails."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
  Public Property ErrorMessage() As String Implements System.Web.UI.IValidator.ErrorMessage
      Get
         Return _validatorErrorMessage
      End Get
      Set(ByVal Value As String)
         _validatorErrorMessage = Value
      End Set
   End Property

   <Category("Client Scripting"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("[Optional] The name of a JavaScript function (without brackets) that should be called when pop up spell checking is finished."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
  Public Property FinishedListener() As String
      Get
         Return _finishedListener
      End Get
      Set(ByVal Value As String)
         ' Same lock as AutoLaunchWhenTextInvalid. After RSMultipleID="multi" the stored value is
         ' "multi_NotifyDone", so assigning exactly that passes and any other name throws.
         If RSMultipleID = Nothing OrElse RSMultipleID = "" Then
            _finishedListener = Value
         Else
            If _finishedListener <> Value Then
               Throw New InvalidOperationException("Cannot change this property while in multiple mode, delete RSMultipleID property value first.")
            End If
         End If
      End Set
   End Property


   <Category("Language"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The UI language."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property GuiLanguage() As LanguageType
      Get
         Return _guiLanguage
      End Get
      Set(ByVal Value As LanguageType)
         _guiLanguage = Value
         ' updateUIText overwrites every caption and menu text with the localized defaults. Any
         ' custom text set before GuiLanguage is therefore lost, so set the language first and the
         ' custom texts after it.
         updateUIText()
      End Set
   End Property

   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The text used for the Ignore All menu item."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property IgnoreAllMenuText() As String
      Get
         Return _ignoreAllMenuText
      End Get
      Set(ByVal Value As String)
         _ignoreAllMenuText = Value
      End Set
   End Property


   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to ignore words with capital letters. "), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property IgnoreCapitalizedWords() As Boolean
      Get
         Return _ignoreCapitalizedWords
      End Get
      Set(ByVal Value As Boolean)
         _ignoreCapitalizedWords = Value
      End Set
   End Property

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

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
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

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to ignore XML/HTML tags, false by default."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property IgnoreXML() As Boolean
      Get
         Return _ignoreXML
      End Get
      Set(ByVal Value As Boolean)
         _ignoreXML = Value
      End Set
   End Property

   ''' <summary>
   ''' Whether the user dictionary should be used in finding suggestions for misspelt words.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether the user dictionary should be used in finding suggestions for misspelt words."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property IncludeUserDictionaryInSuggestions() As Boolean
      Get
         Return _includeUserDictionaryInSuggestions
      End Get
      Set(ByVal Value As Boolean)
         _includeUserDictionaryInSuggestions = Value
      End Set
   End Property

   ''' <summary>
   ''' Hidden from the property grid. Validate normally sets it, and DoRender reads it on the same
   ''' request to queue the automatic launch.
   ''' </summary>
   <Browsable(False)> _
  Public Property IsValid() As Boolean Implements System.Web.UI.IValidator.IsValid
      Get
         Return _validatorIsValid
      End Get
      Set(ByVal Value As Boolean)
         _validatorIsValid = Value
      End Set
   End Property

   <Category("Language"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The language parser to use, this should match the language of the main dictionary where possible."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property LanguageParser() As LanguageType
      Get
         Return _languageParser
      End Get
      Set(ByVal Value As LanguageType)
         _languageParser = Value
      End Set
   End Property

   <Category("Client Scripting"), _
       PersistenceMode(PersistenceMode.Attribute), _
       NotifyParentProperty(True), _
       Description("[Optional] cThe name of a JavaScript function (without brackets) that should be called when the text box switches from the static spell check to edit mode."), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property LeaveStaticSpellCheckListener() As String
      Get
         Return _leaveStaticSpellCheckListener
      End Get
      Set(ByVal Value As String)
         _leaveStaticSpellCheckListener = Value
      End Set
    End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to 'look into' text with hyphens (-), if the word has hyphens in it and this is set true (default), then the text is only OK if all parts are spelt correctly.  Eg. 'fast-car' will be passed as OK, but 'farst-car' will not."), _
      DefaultValue(True), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property LookIntoHyphenatedText() As Boolean
      Get
         Return _lookIntoHyphenatedText
      End Get
      Set(ByVal Value As Boolean)
         _lookIntoHyphenatedText = Value
      End Set
   End Property

   <Category("Appearance"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("The text used for the no spelling errors message."), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property NoSpellErrorsText() As String
      Get
         Return _noSpellErrorsText
      End Get
      Set(ByVal Value As String)
         _noSpellErrorsText = Value
      End Set
   End Property

   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The text used for the No Suggestions menu item."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property NoSuggestionsMenuText() As String
      Get
         Return _noSuggestionsMenuText
      End Get
      Set(ByVal Value As String)
         _noSuggestionsMenuText = Value
      End Set
   End Property


   ''' <summary>
   ''' Required: DoRender throws if it is empty. The value is passed through ResolveUrl before it is
   ''' written out, so an application-relative "~/..." path works.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The URL of the page holding the RapidSpellWInlineHelper control."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property RapidSpellWInlineHelperPage() As String
      Get
         Return _RapidSpellWInlineHelperPage
      End Get
      Set(ByVal Value As String)
         _RapidSpellWInlineHelperPage = Value
      End Set
   End Property

   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The text used for the Remove Duplicate Words menu item."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property RemoveDuplicateMenuText() As String
      Get
         Return _removeDuplicateMenuText
      End Get
      Set(ByVal Value As String)
         _removeDuplicateMenuText = Value
      End Set
   End Property

   <Category("Runtime Errors"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Number of seconds to pass before a message is shown to the user reporting a time-out."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ResponseTimeout() As Integer
      Get
         Return _responseTimeout
      End Get
      Set(ByVal Value As Integer)
         _responseTimeout = Value
      End Set
   End Property

   <Category("Runtime Errors"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The message shown to the user in the event that the spell check request times-out."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ResponseTimeoutMessage() As String
      Get
         Return _responseTimeoutMessage
      End Get
      Set(ByVal Value As String)
         _responseTimeoutMessage = Value
      End Set
   End Property

   ''' <summary>
   ''' The ID of the RapidSpellWebMultiple control managing multi text box checking.  Setting this also sets ShowNoErrorsMessage and AutoLaunchWhenTextInvalid to false, FinishedListener to the ID followed by _NotifyDone and ShowButton to false.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The ID of the RapidSpellWebMultiple control managing multi text box checking."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property RSMultipleID() As String
      Get
         Return _rsMultipleID
      End Get
      Set(ByVal Value As String)
         ' Any non-Nothing value, including "", writes straight to the backing fields. This
         ' bypasses the ShowButton setter, so Width and Height are not shrunk. Clearing the ID
         ' back to Nothing later does not restore the forced values. For example, "m1" gives a
         ' FinishedListener of "m1_NotifyDone", with the button and the no-errors message hidden.
         If Not (Value Is Nothing) Then
            _showNoErrorsMessage = False
            _finishedListener = Value & "_NotifyDone"
            _showButton = False
            _autoLaunchWhenTextInvalid = False
         End If
         _rsMultipleID = Value
      End Set
   End Property


   <Category("Behavior"), _
   PersistenceMode(PersistenceMode.Attribute), _
   NotifyParentProperty(True), _
   Description("Whether to treat hyphenated (-) words as separate words, default is false.  For eg. if this is true text like 'cheap-deals' will be treated as two words 'cheap' and 'deals', otherwise this will be treated as one word 'cheap-deals'."), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property SeparateHyphenWords() As Boolean
      Get
         Return _separateHyphenWords
      End Get
      Set(ByVal Value As Boolean)
         _separateHyphenWords = Value
      End Set
   End Property


   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to show the launcher button (set to false to hide button/images).  The client-side code will be written regardless."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ShowButton() As Boolean
      Get
         Return _showButton
      End Get
      Set(ByVal Value As Boolean)
         ' Hiding the button shrinks the control to 8 by 0 so it takes almost no room. Setting
         ' True later does not restore the earlier size.
         If (Value = False) Then
            Me.Width = 8
            Me.Height = 0
         End If
         _showButton = Value
      End Set
   End Property


   <Category("Appearance"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to show the Change All sub menu item."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
Public Property ShowChangeAllItem() As Boolean
      Get
         Return _ShowChangeAllItem
      End Get
      Set(ByVal Value As Boolean)
         _ShowChangeAllItem = Value
      End Set
   End Property


   ''' <summary>
   ''' Emitted as showNoSpellingErrorsMesg. Setting RSMultipleID forces it to false.
   ''' </summary>
   <Category("Behavior"), _
     PersistenceMode(PersistenceMode.Attribute), _
     NotifyParentProperty(True), _
     Description("Whether to show the launcher button (set to false to hide button/images).  The client-side code will be written regardless."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property ShowNoErrorsMessage() As Boolean
      Get
         Return _showNoErrorsMessage
      End Get
      Set(ByVal Value As Boolean)
         _showNoErrorsMessage = Value
      End Set
   End Property

   <Category("External Files"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The URL of the file to set in Iframes, this avoids SSL warnings."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property SSLFriendlyPage() As String
      Get
         Return _sslFriendlyPage
      End Get
      Set(ByVal Value As String)
         _sslFriendlyPage = Value
      End Set
   End Property

   ''' <summary>
   ''' Stored as free text with no validation and passed into the client config unchanged.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Suggestions method to use.  Either PHONETIC_SUGGESTIONS or HASHING_SUGGESTIONS."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property SuggestionsMethod() As String
      Get
         Return _suggestionsMethod
      End Get
      Set(ByVal Value As String)
         _suggestionsMethod = Value
      End Set
   End Property

   <Category("Behavior"), _
     PersistenceMode(PersistenceMode.Attribute), _
     NotifyParentProperty(True), _
     Description("Whether to look for connected words in suggestions. Eg.myhouse -> my house. Note; ths has a slight performance penalty."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property SuggestSplitWords() As Boolean
      Get
         Return _suggestSplitWords
      End Get
      Set(ByVal Value As Boolean)
         _suggestSplitWords = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The tab order of the control."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Overrides Property TabIndex() As Short
      Get
         Return _tabIndex
      End Get
      Set(ByVal Value As Short)
         _tabIndex = Value
         ' The button is the focusable element, so the tab order is copied onto it. The value is
         ' also kept in a private field instead of the base property.
         _button.TabIndex = Value
      End Set
   End Property

   ''' <summary>
   ''' "Automatic" detection is done by getTBClientID. A server control found under the same parent
   ''' gives its ClientID; otherwise the text is used as a raw client-side element ID.
   ''' </summary>
   <Bindable(True), _
      Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The server/client (automatically detected) ID of the text box to work with."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property TextComponentID() As String
      Get
         Return _textComponentID
      End Get
      Set(ByVal Value As String)
         _textComponentID = Value
      End Set
   End Property

   ''' <summary>
   ''' Any value other than Standard also makes DoRender emit the interface class definition next to
   ''' the instance definition.
   ''' </summary>
   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Use 'Standard' for regular HTML text boxes (input type='text' and textarea). Use 'RichTextBox' for RichTextBox.com text boxes. Use 'Custom' to define your own interface."), _
      DefaultValue(TextComponentInterfaceType.Standard), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property TextComponentInterface() As TextComponentInterfaceType
      Get
         Return _textComponentInterface
      End Get
      Set(ByVal Value As TextComponentInterfaceType)
         _textComponentInterface = Value
      End Set
   End Property

   <Bindable(True), _
      Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("The user dictionary file on the server for the user. This should be an absolute path."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property UserDictionaryFile() As String
      Get
         Return _userDictionaryFile
      End Get
      Set(ByVal Value As String)
         _userDictionaryFile = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to use XMLHttpRequest (when it's available) to communicate with the server - typically this is best set true."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Overridable Property UseXMLHTTPWhenAvailable() As Boolean
      Get
         Return _UseXMLHTTPWhenAvailable
      End Get
      Set(ByVal Value As Boolean)
         _UseXMLHTTPWhenAvailable = Value
      End Set
   End Property


   <Category("Behavior"), _
      Description("Whether to use parser version 2 - Set to false for backwards (pre v3.4) compatibility.  This causes approx. 10-20% speed reduction for spelling error identification.")> _
   Public Property V2Parser() As Boolean
      Get
         Return _v2Parser
      End Get
      Set(ByVal Value As Boolean)
         _v2Parser = Value
      End Set
   End Property

   ''' <summary>
   ''' When false, Validate always reports valid, whatever the text or the hidden field contains.
   ''' </summary>
   <Category("Validator"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to work as a validator."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property Validator() As Boolean
      Get
         Return _validator
      End Get
      Set(ByVal Value As Boolean)
         _validator = Value
      End Set
   End Property

   <Category("Behavior"), _
      PersistenceMode(PersistenceMode.Attribute), _
      NotifyParentProperty(True), _
      Description("Whether to show duplicate words as errors (eg. 'this is is an error')."), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   Public Property WarnDuplicates() As Boolean
      Get
         Return _warnDuplicates
      End Get
      Set(ByVal Value As Boolean)
         _warnDuplicates = Value
      End Set
   End Property

#End Region

#Region "methods"
   ''' <summary>
   ''' Checks if there are errors in the text box to check, using a checker engine set up with this control's settings.
   ''' </summary>
   Public Overridable Function CheckTextBoxForErrors() As Boolean
      ' Creates a fresh RapidSpellWeb only to borrow its checker engine, copies the detection
      ' settings onto it, checks the target text, and returns True when at least one bad word
      ' exists. Suggestion-only settings are not copied.
      Dim rs As New RapidSpellWeb
      Dim engine As ICheckerEngine

      engine = rs.CheckerEngine

      engine.IgnoreXML = IgnoreXML
      engine.IgnoreWordsWithDigits = IgnoreWordsWithDigits

      ' The dictionary path is applied only when one is given. An empty value leaves the engine's
      ' own dictionary setting in place.
      If Not (Me.DictFile Is Nothing) AndAlso Me.DictFile <> "" Then
         engine.DictFilePath = Me.DictFile
      End If

      If Not (Me.UserDictionaryFile Is Nothing) AndAlso UserDictionaryFile <> "" Then
         engine.SetUserDictionary(Me.UserDictionaryFile)
      End If

      engine.AllowMixedCase = Me.AllowMixedCase
      engine.SetIgnoreCapitalizedWords(Me.IgnoreCapitalizedWords)
      engine.CheckCompoundWords = Me.CheckCompoundWords
      engine.IgnoreURLsAndEmailAddresses = Me.IgnoreURLsAndEmailAddresses
      engine.LanguageParser = Me.LanguageParser
      engine.LookIntoHyphenatedText = Me.LookIntoHyphenatedText
      engine.SetSeparateHyphenWords(_separateHyphenWords)
      engine.V2Parser = Me.V2Parser
      engine.WarnDuplicates = Me.WarnDuplicates

      ' The lookup is scoped to the parent's naming container, the same one getTBClientID uses.
      Dim txtC As Control = MyBase.Parent.FindControl(Me.TextComponentID)

      ' Only a server TextBox can be checked here. If nothing is found, or the control is another
      ' type, the method returns False ("no errors") and validation passes.
      If Not (txtC Is Nothing) AndAlso TypeOf (txtC) Is TextBox Then
         engine.Check(CType(txtC, TextBox).Text)
         ' After Check, a non-Nothing first bad word means the text has at least one error.
         Return Not (engine.NextBadWord() Is Nothing)
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Does the actual rendering of the control.
   ''' </summary>
   ''' <param name="output"></param>
   Private Sub DoRender(ByVal output As HtmlTextWriter)
      ' Both required properties fail the render with an exception. RenderForDesign shows warnings
      ' for the same cases instead.
      If Me.TextComponentID = Nothing OrElse Me.TextComponentID = "" Then
         Throw New ArgumentException("The TextComponentID property has not been set in the RapidSpellWInline control")
      End If

      If Me.RapidSpellWInlineHelperPage = Nothing OrElse Me.RapidSpellWInlineHelperPage = "" Then
         Throw New ArgumentException("The RapidSpellWInlineHelperPage property has not been set in RapidSpellWInline")
      End If

      ' Rendered inside the control's tag so the field sits within the form and is posted back.
      validationRun.RenderControl(output)

      ' One handler string serves both the button's onClick and the auto-launch queue, so both
      ' routes start the same client check.
      Dim onSpellHandler As String = Me.jsObject & ".OnSpellButtonClicked()"

      output.WriteLine("<script type='text/javascript'>")

      ' Declares a global variable named by jsObject. For example, ClientID "RSWI1" gives "var
      ' RSWI1_SpellChecker = new SpellChecker('TextBox1');".
      output.WriteLine("var " & Me.jsObject & " = new SpellChecker('" + textBoxClientID + "');")

      'writes out the configuration.
      output.WriteLine(Me.jsObject & ".config = " & _config)
      ' _config already ends with a semicolon, which is why the line above adds none.
      output.WriteLine(Me.jsObject & ".rapidSpellWebPage = """ & Me.ResolveUrl(Me.RapidSpellWInlineHelperPage) & """;")

      output.WriteLine(Me.jsObject & ".buttonID = """ & buttonClientID & """")

      ' Boolean.ToString gives "True" or "False", and lowering it makes a valid JavaScript
      ' literal.
      output.WriteLine(Me.jsObject & ".showNoSpellingErrorsMesg = " & ShowNoErrorsMessage.ToString.ToLower & ";")

      ' The texts are placed between single quotes exactly as set.
      output.WriteLine(Me.jsObject & ".noSuggestionsText = '" & Me.NoSuggestionsMenuText & "';")
      output.WriteLine(Me.jsObject & ".ignoreAllText = '" & Me.IgnoreAllMenuText & "';")
      output.WriteLine(Me.jsObject & ".addText = '" & Me.AddMenuText & "';")
      output.WriteLine(Me.jsObject & ".editText = '" & Me.EditMenuText & "';")
      output.WriteLine(Me.jsObject & ".changeAllText = '" & Me.ChangeAllText & "';")
      output.WriteLine(Me.jsObject & ".showChangeAllItem = " & ShowChangeAllItem.ToString.ToLower & ";")
      output.WriteLine(Me.jsObject & ".removeDuplicateText = '" & Me.RemoveDuplicateMenuText & "';")
      output.WriteLine(Me.jsObject & ".buttonTextSpellChecking = '" & Me.ButtonTextSpellChecking & "';")
      output.WriteLine(Me.jsObject & ".buttonTextSpellMode = '" & Me.ButtonTextSpellMode & "';")
      output.WriteLine(Me.jsObject & ".buttonText = '" & Me.ButtonText & "';")
      output.WriteLine(Me.jsObject & ".noSpellingErrorsText = '" & Me.NoSpellErrorsText & "';")
      ' The number is quoted, so the client receives the seconds as a string such as '20'.
      output.WriteLine(Me.jsObject & ".responseTimeout = '" & Me.ResponseTimeout & "';")
      output.WriteLine(Me.jsObject & ".responseTimeoutMessage = '" & Me.ResponseTimeoutMessage & "';")
      output.WriteLine(Me.jsObject & ".changeButtonTextWithState = " & Me.ChangeButtonTextWithState.ToString.ToLower & ";")
      ' The Add menu item is offered only when a user dictionary file is configured, because
      ' adding a word needs somewhere to store it.
      output.WriteLine(Me.jsObject & ".showAddMenuItem = " & (Not (Me.UserDictionaryFile Is Nothing) AndAlso Me.UserDictionaryFile <> "").ToString.ToLower & ";")
      ' Gives the client the posted field that Validate later reads.
      output.WriteLine(Me.jsObject & ".hasRunFieldID = """ + validationRun.ClientID + """;")
      output.WriteLine(Me.jsObject & ".doubleClickSwitchesMode = " & Me.DoubleClickSwitchesMode.ToString.ToLower & ";")
      output.WriteLine(Me.jsObject & ".useXMLHTTP = " & Me.UseXMLHTTPWhenAvailable.ToString.ToLower & ";")
      output.WriteLine(Me.jsObject & ".ignoreXML = " & Me.IgnoreXML.ToString.ToLower & ";")

      ' Each listener line is written only when a name is set, so the client object keeps its own
      ' default otherwise.
      If Not (Me.FinishedListener Is Nothing) AndAlso Me.FinishedListener <> "" Then
        output.WriteLine(Me.jsObject & ".finishedListener = '" & Me.FinishedListener & "';")
      End If


      If Not (Me.EnterStaticSpellCheckListener Is Nothing) AndAlso Me.EnterStaticSpellCheckListener <> "" Then
        output.WriteLine(Me.jsObject & ".enterStaticSpellCheckListener = '" & Me.EnterStaticSpellCheckListener & "';")
      End If

      If Not (Me.LeaveStaticSpellCheckListener Is Nothing) AndAlso Me.LeaveStaticSpellCheckListener <> "" Then
        output.WriteLine(Me.jsObject & ".leaveStaticSpellCheckListener = '" & Me.LeaveStaticSpellCheckListener & "';")
      End If

      ' The factory gets the interface type, the resolved client ID and the parent control, and
      ' supplies the JavaScript that reads and writes the target box.
      Dim f As New TextBoxHtmlInterfaceFactory(TextComponentInterface, textBoxClientID, Parent)
      output.WriteLine(Me.jsObject & ".tbInterface = " & f.GetShortHtmlInterfaceObjectInstanceDef())

      ' Appends this instance to the page-wide rsw_scs array that all instances on the page share.
      output.WriteLine("rsw_scs[rsw_scs.length] = " & Me.jsObject & ";")

      If Me.TextComponentInterface <> TextComponentInterfaceType.Standard Then
        output.WriteLine(f.GetHtmlInterfaceClassDef())
      End If

      ' Queued only when all three hold: auto-launch is on, the control acts as a validator, and
      ' this request's validation failed. For example, a postback with HAS_RUN "false" and a
      ' misspelling sets IsValid False, so the check starts when the page loads.
      If Me.AutoLaunchWhenTextInvalid AndAlso Me.Validator AndAlso Not Me.IsValid Then
        output.WriteLine("rsw_aux_oninit_handlers[rsw_aux_oninit_handlers.length]='" & onSpellHandler & "';")
      End If

      output.WriteLine("</script>")

      ' The onClick attribute is added at render time because the handler text depends on
      ' jsObject, which is only known after PreRender.
      If Me.ShowButton Then
         _button.Attributes.Add("onClick", onSpellHandler)

         _button.RenderControl(output)
      End If
   End Sub

   ''' <summary>
   ''' Empty input gives "". A server control found under the parent gives its ClientID, such as
   ''' "ctl00_TextBox1" for "TextBox1" inside a container. If nothing is found, the ID is returned
   ''' unchanged and treated as a plain HTML element ID.
   ''' </summary>
   Private Function getTBClientID() As String
      If TextComponentID = Nothing OrElse TextComponentID = "" Then
         Return ""
      Else
        Dim o As Object = MyBase.Parent.FindControl(TextComponentID)

        If o Is Nothing Then
          Return TextComponentID
        Else
          Return CType(o, Control).ClientID
        End If
      End If
   End Function

#End Region

#Region "web control overrides"
   ''' <summary>
   ''' Calls the register script methods once and adds the control to the page validators.
   ''' </summary>
   ''' <param name="e"></param>
   Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
      ' Without an explicit page, the iframe falls back to the library's own blank.html resource
      ' URL.
      If _sslFriendlyPage Is Nothing OrElse _sslFriendlyPage = "" Then
         _sslFriendlyPage = Globals.resourceURL(Me.Page, "blank.html")
      End If

      ' Every registration is keyed, so with several instances on a page only the first one
      ' registers each block. As a result the iframe uses the first instance's SSLFriendlyPage.
      With Me.Page
         If Not .IsStartupScriptRegistered("rsw_iframe") Then
           ' The hidden iframe named "rswinline" is shared by all instances. Giving it a real src
           ' page avoids mixed-content warnings on secure pages.
           .RegisterStartupScript("rsw_iframe", "<iframe style='height:0px; width:0px;visibility:hidden;' id=""rswinline"" name=""rswinline"" src=""" & Me.SSLFriendlyPage & """></iframe>")
         End If

         If Not .IsClientScriptBlockRegistered("rsw_includes") Then
            .RegisterClientScriptBlock("rsw_includes", JSProv.rsw_includes)
         End If

         If Not .IsClientScriptBlockRegistered("rsw_INLINE_includes") Then
            .RegisterClientScriptBlock("rsw_INLINE_includes", JSProv.rsw_INLINE_includes(Me.Page))
         End If

         If Not .IsClientScriptBlockRegistered("rsw_CSS_includes") Then
            .RegisterClientScriptBlock("rsw_CSS_includes", JSProv.rsw_CSS_includes(Me.Page))
         End If

         If Not .IsClientScriptBlockRegistered("rsw_TB_includes") Then
            .RegisterClientScriptBlock("rsw_TB_includes", JSProv.rsw_TB_includes)
         End If

         ' The state script applies only to a plain text button (no mouse-out image) that should
         ' change its caption. It disables the button and shows the checking text on
         ' TRANSITION-CHECKING, shows the spell-mode text on CHECKING, and restores the start text
         ' on EDITING.
         If Me.ShowButton Then
            If Button.ImageMouseOut Is Nothing OrElse Button.ImageMouseOut = "" Then
               If Not .IsClientScriptBlockRegistered("rsw_button_states") AndAlso Me.ChangeButtonTextWithState Then
                  .RegisterClientScriptBlock("rsw_button_states", "<script type=text/javascript>function rsw_inline_button_OnStateChanged(state, buttonID, buttonTextSpellChecking, buttonTextSpellMode, buttonText){var button = document.getElementById(buttonID);if(button!=null && state=='TRANSITION-CHECKING'){ button.value=buttonTextSpellChecking; button.disabled = true;}if(button!=null && state=='CHECKING'){ button.value=buttonTextSpellMode;button.disabled = false;}if(button!=null && state=='EDITING'){ button.value=buttonText;button.disabled = false;}}</script>")
               End If
            End If
         End If
      End With
      ' The base OnInit runs after the script registrations and before the control adds itself to
      ' the validators.
      MyBase.OnInit(e)

      If Not Me.Page Is Nothing Then
         ' Joining Page.Validators is what makes Page.Validate call this control's Validate.
         ' OnUnload removes it again.
         Me.Page.Validators.Add(Me)
      End If
   End Sub

   ''' <summary>
   ''' Gets the client ID of the box to spell check and also gets the config ready for output, this property is finalised at this point
   ''' </summary>
   ''' <param name="e"></param>
   Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
      ' Spaces become underscores so the name is a valid JavaScript identifier. For example, "RS
      ' 1" gives "RS_1_SpellChecker".
      jsObject = (Me.ClientID & "_SpellChecker").Replace(" "c, "_"c)

      ' The client IDs are resolved here because by PreRender the control tree and naming prefixes
      ' are final.
      textBoxClientID = getTBClientID()

      buttonClientID = _button.ClientID

      ' Builds two parallel arrays, each 19 entries long, matched by position. Adding a setting
      ' means adding its key and its value at the same index. Booleans are concatenated directly,
      ' so they arrive as the quoted strings 'True' or 'False' rather than lowercase literals.
      Me._config = " {keys:['UserDictionaryFile', 'DictFile', 'SuggestionsMethod', " & _
   "'LanguageParser','SeparateHyphenWords', 'V2Parser','SSLFriendlyPage', " & _
   "'SuggestSplitWords','IncludeUserDictionaryInSuggestions', 'WarnDuplicates', " & _
   "'IgnoreWordsWithDigits', 'CheckCompoundWords', 'LookIntoHyphenatedText', 'GuiLanguage'," & _
   "'IgnoreXML', 'IgnoreCapitalizedWords', 'ConsiderationRange', " & _
   "'IgnoreURLsAndEmailAddresses', 'AllowMixedCase']," & _
      "values:['" & Me.UserDictionaryFile.Replace("\", "\\") & "', '" & _
   Me.DictFile.Replace("\", "\\") & "', '" & Me.SuggestionsMethod & "', '" & Me.LanguageParser.ToString() & "', '" & Me.SeparateHyphenWords & "', '" & Me.V2Parser & _
   "', '" & Me.SSLFriendlyPage & "', '" & Me.SuggestSplitWords & "', '" & _
      Me.IncludeUserDictionaryInSuggestions & "', '" & Me.WarnDuplicates & "', '" & _
      Me.IgnoreWordsWithDigits & "', '" & Me.CheckCompoundWords & "', '" & _
      Me.LookIntoHyphenatedText & "', '" & Me.GuiLanguage.ToString() & "', '" & Me.IgnoreXML & "', '" & _
   Me.IgnoreCapitalizedWords & "', '" & Me.ConsiderationRange & "', '" & _
   Me.IgnoreURLsAndEmailAddresses & "', '" & Me.AllowMixedCase & "']};"

      ' The base PreRender is called last, once the cached IDs and the config are ready.
      MyBase.OnPreRender(e)
   End Sub


   ''' <summary>
   ''' Remove RapidSpellWInline from the validators collection when the server control is unloaded.
   ''' </summary>
   ''' <param name="e"></param>
   Protected Overrides Sub OnUnload(ByVal e As System.EventArgs)
      ' Paired with the Add in OnInit, so the page's validator collection does not keep this
      ' control after unload.
      If Not Me.Page Is Nothing Then
         Me.Page.Validators.Remove(Me)
      End If

      MyBase.OnUnload(e)
   End Sub

   ''' <summary>
   ''' Standard rendering method - writes out the required client-side code to the page.
   ''' </summary>
   ''' <param name="output"></param>
   Protected Overrides Sub RenderContents(ByVal output As System.Web.UI.HtmlTextWriter)
      ' All output goes through DoRender, so the control's outer tag wraps the hidden field, the
      ' script and the button.
      Me.DoRender(output)
   End Sub

   ''' <summary>
   ''' Registers the layer for older browsers and the version comment after the end tag.
   ''' </summary>
   ''' <param name="writer"></param>
   Public Overrides Sub RenderEndTag(ByVal writer As System.Web.UI.HtmlTextWriter)
      ' The fallback div is keyed by the text box's client ID, so each target box gets exactly
      ' one. The version comment is keyed once for the page.
      MyBase.RenderEndTag(writer)
      Me.Page.RegisterStartupScript(textBoxClientID & "_D", "<div id='" & textBoxClientID & "_D' class='oldBrowserBox' style='display:none;width:400px; height:300px;position:absolute;'></div>")
      Me.Page.RegisterStartupScript("rsw_version", "<!-- " & System.Reflection.Assembly.GetExecutingAssembly().FullName & "-->")
   End Sub

   ''' <summary>
   ''' Renders required helper text for the design environment.
   ''' </summary>
   ''' <param name="output"></param>
   Public Sub RenderForDesign(ByVal output As System.Web.UI.HtmlTextWriter)
      ' Mirrors the runtime button choice for design view: a plain button when no mouse-out image
      ' is set, otherwise a linked image that swaps on mouse events.
      If Me._showButton Then
         If (_button.ImageMouseOut Is Nothing) OrElse (_button.ImageMouseOut = "") Then
            _button.RenderControl(output)
         Else
            output.Write("<a href=""#stayhere"" ><img border='0' src=""" & _button.ImageMouseOut & """ onMouseOver=""this.src=" & Me.ClientID & "Over.src"" onMouseOut=""this.src=" & Me.ClientID & "Out.src"" onMouseDown=""this.src=" & Me.ClientID & "Down.src"" onMouseUp=""this.src=" & Me.ClientID & "Over.src""></a>")
         End If
      Else
        ' A small dashed placeholder marks the control in design view when the button is hidden.
        output.Write("<table border=0 style='border:1px dashed #aaaaaa;' cellpadding=01 cellspacing=0 height=8 width=8><tr><td><font face='arial' size=0 font color=#999999>RSWI</font></td></tr></table>")
      End If

      ' The two checks are chained with ElseIf, so only the first missing required property is
      ' reported at a time.
      If Me.TextComponentID = Nothing OrElse Me.TextComponentID.Equals("") Then
         output.Write("<br><font face='arial' size=0 color=red>TextComponentID property should be set.</font>")
      ElseIf Me.RapidSpellWInlineHelperPage = Nothing OrElse Me.RapidSpellWInlineHelperPage.Equals("") Then
         output.Write("<br><font face='arial' size=0 font color=red>RapidSpellWInlineHelperPage property should be set.</font>")
      End If
   End Sub

   ''' <summary>
   ''' Each caption is set through TypeDescriptor rather than a field, so the property setters run
   ''' (ButtonText also relabels the button). Each text is fetched from CultureText, keyed by its
   ''' English wording and the current GUI language.
   ''' </summary>
   Private Sub updateUIText()
      TypeDescriptor.GetProperties(Me)("ButtonText").SetValue(Me, CultureText.Get("Check Spelling", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("ButtonTextSpellChecking").SetValue(Me, CultureText.Get("Checking...", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("ButtonTextSpellMode").SetValue(Me, CultureText.Get("Resume Editing", _guiLanguage))

      TypeDescriptor.GetProperties(Me)("AddMenuText").SetValue(Me, CultureText.Get("Add", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("RemoveDuplicateMenuText").SetValue(Me, CultureText.Get("Remove duplicate word", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("IgnoreAllMenuText").SetValue(Me, CultureText.Get("Ignore All", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("EditMenuText").SetValue(Me, CultureText.Get("Edit...", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("NoSuggestionsMenuText").SetValue(Me, CultureText.Get("No suggestions", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("NoSpellErrorsText").SetValue(Me, CultureText.Get("No Spelling Errors In Text.", _guiLanguage))
      TypeDescriptor.GetProperties(Me)("ChangeAllText").SetValue(Me, CultureText.Get("All", _guiLanguage))
   End Sub
#End Region

#Region "validator stuff"
   ''' <summary>
   ''' Three outcomes: not acting as a validator gives valid. A hidden field left at "false" runs
   ''' the server check, so "teh" in the box makes IsValid False. Any other posted value, meaning
   ''' the client check ran, gives valid without rechecking.
   ''' </summary>
   Public Overridable Sub Validate() Implements System.Web.UI.IValidator.Validate
      If Me.Validator Then
         If validationRun.Value = "false" Then
            IsValid = Not Me.CheckTextBoxForErrors
         Else
            IsValid = True
         End If
      Else
         IsValid = True
      End If
   End Sub

#End Region


End Class
End Namespace
