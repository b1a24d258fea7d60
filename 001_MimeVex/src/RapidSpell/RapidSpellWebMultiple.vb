' Runs spell checking in sequence over several launcher controls, popup ('L') and inline ('I'),
' from one button. In OnPreRender it resolves the configured launcher IDs against the parent
' control and expands supported containers into the launchers they hold. It then builds a client
' script holding two parallel arrays, the client IDs and their type letters, plus the functions
' <ID>_RunSpellCheck and <ID>_NotifyDone, which step through the arrays one control at a time.
' RenderContents writes that cached script, then either the RSButton or an image anchor; both call
' <ID>_RunSpellCheck(true). With PostBackOnFinish set, the last step posts back to this control,
' and RaisePostBackEvent raises Finish.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Collections
Imports System.Drawing


Namespace RapidSpell

	''' <summary>
	''' Lists the launchers in RapidSpellWebLaunchers, drives them from one button, and reports the
	''' finish on the client and, optionally, on the server. EnableViewState always reads False, so
	''' no property value survives a postback through view state.
	''' </summary>
	<Designer(GetType(MimeVex.RapidSpell.Design.RapidSpellWebMultipleDesigner))> _
	<DefaultProperty("RapidSpellWebLaunchers"), ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.RapidSpellWebMultiple.bmp"), ParseChildren(True), PersistChildren(False), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
	Public Class RapidSpellWebMultiple
		Inherits WebControls.WebControl
		Implements IPostBackEventHandler, INamingContainer


#Region " Public Instance Members "
		''' <summary>
		''' Raised only on the postback that the generated script's _rsPostBack&lt;ClientID&gt;
		''' function sends when the client-side sequence ends.
		''' </summary>
		<Description("Fired when the spell check is finished AND PostBackOnFinish==true.")> _
		Public Event Finish As EventHandler

		Public Sub New()
			MyBase.new()

			' The button must exist before updateUIText runs, because that method writes the
			' localized caption into _button.Value.
			_button = New RSButton("button")

			'Localized default strings
			updateUIText()
		End Sub

#End Region

#Region " INamingContainer Implementation "

		''' <summary>
		''' Combined with AND across every launcher that implements IValidator. One launcher with
		''' IsValid=False makes it False, which can trigger the automatic start in
		''' getControlClientScript.
		''' </summary>
		Private launchersAreValid As Boolean = True
		''' <summary>
		''' Set by appendLauncherType whenever an 'I' entry is emitted. It selects how the automatic
		''' start script is registered.
		''' </summary>
		Private collectionContainsInline As Boolean = False
		''' <summary>
		''' Holds the script built in OnPreRender, so RenderContents can write it without building
		''' it again.
		''' </summary>
		Private controlClientScript As String = ""

		''' <summary>
		''' Appends quoted client IDs to launcherList and type letters to launcherTypeList, then
		''' returns the extended list string. appenedLauncher is set to True only if something was
		''' added, and the caller uses that to decide whether to drop the separator it appended.
		''' </summary>
		Private Function appendLauncher(ByVal rswlCur As Control, ByVal launcherList As String, ByVal launcherTypeList As StringBuilder, ByRef appenedLauncher As Boolean) As String
			If TypeOf rswlCur Is RapidSpell.RapidSpellWebLauncher OrElse TypeOf rswlCur Is RapidSpell.RapidSpellWInline Then
				' Spaces in the client ID become underscores, so the ID matches the names of the
				' generated client objects (for example "<id>_SpellChecker").
				launcherList &= """" & rswlCur.ClientID.Replace(" "c, "_"c) & """"
				appendLauncherType(rswlCur, launcherTypeList, rswlCur.ClientID)
				appenedLauncher = True
				' Validity is sampled here while the script is built, so it reflects the
				' validators' state at PreRender time.
				If TypeOf rswlCur Is IValidator Then launchersAreValid = launchersAreValid AndAlso DirectCast(rswlCur, IValidator).IsValid
				Return launcherList
			ElseIf RapidSpellWebLauncherCollection.IsSupportedContainer(rswlCur) Then
				Dim isFirstOne As Boolean = True
				Dim launcherArray As ArrayList = RapidSpellWebLauncherCollection.FindAllLaunchers(rswlCur)
				For Each childControl As Control In launcherArray
					If Not isFirstOne Then
						launcherList &= ","
						launcherTypeList.Append(",")
					End If
					launcherList &= """" & childControl.ClientID.Replace(" "c, "_"c) & """"
					' The container's ClientID is passed as the fallback ID. The child is not
					' Nothing, so appendLauncherType decides the type from the child's own type
					' and never reads that ID.
					appendLauncherType(childControl, launcherTypeList, rswlCur.ClientID)
					appenedLauncher = True
					If TypeOf childControl Is IValidator Then launchersAreValid = launchersAreValid AndAlso DirectCast(childControl, IValidator).IsValid

					' Only launchers found inside a container get RSMultipleID set to this
					' control's ID. A launcher named directly in the list is left as it is.
					If TypeOf childControl Is RapidSpellWebLauncher Then
						DirectCast(childControl, RapidSpellWebLauncher).RSMultipleID = Me.ID
					ElseIf TypeOf childControl Is RapidSpellWInline Then
						DirectCast(childControl, RapidSpellWInline).RSMultipleID = Me.ID
					End If

					isFirstOne = False
				Next
			End If
			Return launcherList
		End Function


		''' <summary>
		''' Appends one quoted type letter: 'L' for a RapidSpellWebLauncher and 'I' for anything
		''' else. Every 'I' also sets collectionContainsInline.
		''' </summary>
		Private Sub appendLauncherType(ByVal rswlCur As Control, ByVal launcherTypeList As StringBuilder, ByVal clientID As String)
			If TypeOf rswlCur Is RapidSpell.RapidSpellWebLauncher Then
				launcherTypeList.Append("'L'")
			ElseIf rswlCur IsNot Nothing Then
				launcherTypeList.Append("'I'")
				collectionContainsInline = True
			ElseIf rswlCur Is Nothing Then
				' No control was found for this ID, so the ID text decides the type. For example,
				' "Inline2" gives 'I' and "Launcher1" gives 'L'.
				If clientID.IndexOf("Inline") > -1 Then
					launcherTypeList.Append("'I'")
					collectionContainsInline = True
				Else
					launcherTypeList.Append("'L'")
				End If
			End If
		End Sub


		''' <summary>
		''' Builds the complete client script and may also register a startup script. It reads the
		''' current property values, so anything set after PreRender does not reach the client-side
		''' code.
		''' </summary>
		Private Function getControlClientScript() As String
			Dim launcherList As String = ""
			Dim launcherTypeList As New StringBuilder("")
			' Global variable that holds the popup window across steps. Because its name uses
			' Me.ID, the focus, reuse and close checks all point at the same window.
			Dim objectToPopUp As String = Me.ID & "_PopUpWin"

			Dim listenerLine As String = ""
			' The listener is called as "Name(checkCompleted);". checkCompleted is False when a
			' step ended early.
			If FinishedListener IsNot Nothing AndAlso Not FinishedListener.Equals("") Then
				listenerLine = FinishedListener & "(checkCompleted);"
			End If

			Dim finishText As String = ""
			If ShowFinishedMessage Then
				' Backslashes are escaped before quotes, so the backslash added in front of a
				' quote is not doubled. For example, It's becomes It\'s inside the alert('...')
				' literal.
				finishText = "if(spellCheckFinished)alert('" & CultureText.Get(_finishedText, _guiLanguage).Replace("\", "\\").Replace("'", "\'") & "');"
			End If

			'Collect the launchers from the launchers list and from any of themselves
			If RapidSpellWebLaunchers IsNot Nothing Then
				' Example: entries "L1" (a found RapidSpellWebLauncher) and "Inline2" (not found)
				' give rapidSpellControls = ["L1","Inline2"] and rapidSpellControlTypes =
				' ['L','I'].
				For C As Integer = 0 To RapidSpellWebLaunchers.Count - 1
					' IDs are looked up through the parent's FindControl, so they are resolved
					' relative to this control's parent and not to the page.
					Dim launcherID As Control = Me.Parent.FindControl(RapidSpellWebLaunchers.Item(C))
					Dim addedStaticLauncher As Boolean = False
					If launcherID IsNot Nothing Then
						launcherList = appendLauncher(launcherID, launcherList, launcherTypeList, addedStaticLauncher)
					Else
						' An ID with no matching control is still emitted exactly as written, with
						' no space replacement, on the assumption that client objects with that
						' name exist.
						launcherList &= """" & RapidSpellWebLaunchers.Item(C) & """"
						addedStaticLauncher = True
						appendLauncherType(launcherID, launcherTypeList, RapidSpellWebLaunchers.Item(C))
					End If

					' Both lists get the separator together, so the two arrays stay the same
					' length and index-aligned.
					If C < RapidSpellWebLaunchers.Count - 1 Then
						launcherList &= ","
						launcherTypeList.Append(",")
					End If
					' If this entry added nothing, such as an empty container, the separator just
					' appended is removed. Example: a first entry "Grid1" with no launchers makes
					' the list "," and then "" again, before the next ID is added.
					If Not addedStaticLauncher AndAlso launcherList.Length > 0 AndAlso launcherList.Chars(launcherList.Length - 1) = "," Then
						launcherList = launcherList.Substring(0, launcherList.Length - 1)
						launcherTypeList.Remove(launcherTypeList.Length - 1, 1)
					End If
				Next
			End If

			Dim sslCheckBlankSite As String = ""
			' With a blank.html URL, window.open loads a real page instead of an empty URL.
			If SSLFriendly Then sslCheckBlankSite = "blank.html"

			Dim leftPosition As String = ""
			Dim topPosition As String = ""
			Dim postbackFunction As String = ""
			Dim postbackCall As String = ""

			If PostBackOnFinish Then
				' GetPostBackEventReference targets this control, so the postback arrives at
				' RaisePostBackEvent and then at OnFinish.
				postbackFunction = "function _rsPostBack" & Me.ClientID & "(){" & Me.Page.GetPostBackEventReference(Me) & ";}"
				postbackCall = "_rsPostBack" & Me.ClientID & "();"
			End If

			' rapidSpellControls, rapidSpellControlTypes, checking, currentlyChecking and the
			' other state variables are page globals without a per-control prefix. Only the
			' functions and the popup variable carry Me.ID. RunSpellCheck starts the check at
			' index currentlyChecking: inline entries go through <id>_SpellChecker, and popup
			' entries open or reuse the window and call popUpCheckSpelling<id>. Each step ends
			' with NotifyDone, which moves to the next index or finishes. When the sequence
			' finishes, it closes the popup (if configured), resets the index, and then runs the
			' alert, the listener and the postback, in that order.
			Dim controlClientScript As String = "<script type=text/javascript>" & _
																 "var checking = false;" & _
																 "var " & objectToPopUp & ";" & _
																 "var rapidSpellControls = [" & launcherList & "]; " & _
																 "var rapidSpellControlTypes = [" & launcherTypeList.ToString() & "]; " & _
																 "var checkCompleted=true;" & _
																 "var currentlyChecking = 0; " & _
																 "var rsw_mult_use_update = false; " & _
																 "var isOverlayed=false;" & _
																 "function " & Me.ID & "_RunSpellCheck(buttonClick)" & _
																 "{" & _
																 "if (rapidSpellControlTypes[currentlyChecking]=='I'){if (buttonClick) checking=true;" & _
																 If(StartedOnTextBoxListener <> "", StartedOnTextBoxListener & "(document.getElementById(eval(rapidSpellControls[currentlyChecking]+""_SpellChecker.textBoxID"")));", "") & _
																 "eval(""var curState=""+rapidSpellControls[currentlyChecking]+""_SpellChecker.state"");if(currentlyChecking==0){isOverlayed=false;for(var ch=0; ch<rapidSpellControls.length; ch++){if(rapidSpellControlTypes[ch]!='I')continue;eval(""var cs=""+rapidSpellControls[ch]+""_SpellChecker.state"");if(cs=='overlay')isOverlayed=true;}}if(isOverlayed && curState!='overlay'){" & Me.ID & "_NotifyDone(true);} else {eval(rapidSpellControls[currentlyChecking]+""_SpellChecker.OnSpellButtonClicked()"");}} else " & _
																 "{" & _
																 "if (buttonClick && " & objectToPopUp & "!=null && !" & objectToPopUp & ".closed) " & _
																 "{" & _
																 objectToPopUp & ".focus();" & _
																 "}" & _
																 " else " & _
																 "{" & _
																 "if (buttonClick) {checking=true;currentlyChecking=0;}" & _
																 "if(!(" & If(IgnoreEmptyTextBoxes, "true", "false") & " && currentlyChecking>0 && eval('rsTCInt'+rapidSpellControls[currentlyChecking]+'.getText()==""""'))){" & vbLf & _
																 "if (checking && (" & objectToPopUp & "==null || " & objectToPopUp & ".closed)){ " & _
																 objectToPopUp & " = window.open('" & sslCheckBlankSite & "', 'rspellwin', 'resizable=yes,scrollbars=auto,dependent=yes,toolbar=no," & If(_windowX >= 0, "left=" & _windowX.ToString() & ",", "") & If(_windowY >= 0, "top=" & _windowY.ToString() & ",", "") & "status=no,location=no,menubar=no,width=" & _windowWidth.ToString() & ",height=" & _windowHeight.ToString() & "');}" & _
																 "if (" & objectToPopUp & "!=null && !" & objectToPopUp & ".closed){" & vbLf & _
																 If(StartedOnTextBoxListener <> "", StartedOnTextBoxListener & "(document.getElementById(eval(""rsTCInt""+rapidSpellControls[currentlyChecking]+"".tbName"")));", "") & _
																 "rsw_mult_use_update = " & _useSmoothTransitions.ToString().ToLower() & " && currentlyChecking>0;" & _
																 "eval(""popUpCheckSpelling""+rapidSpellControls[currentlyChecking]+""('rsTCInt""+rapidSpellControls[currentlyChecking]+""')"");" & vbLf & _
																 "rsw_mult_use_update = false;}" & _
																 "} " & _
																 "else " & _
																 Me.ID & "_NotifyDone(true);" & vbLf & _
																 "}" & _
																 "}" & _
																 "} " & _
																 "function " & Me.ID & "_NotifyDone(spellCheckFinished)" & _
																 "{" & _
																 "currentlyChecking++;" & _
																 "checkCompleted=spellCheckFinished;" & _
																 "if(rapidSpellControlTypes[currentlyChecking-1]=='L'){" & _
																 If(FinishedOnTextBoxListener <> "", FinishedOnTextBoxListener & "(document.getElementById(eval(""rsTCInt""+rapidSpellControls[currentlyChecking-1]+"".tbName"")));", "") & _
																 ";} else {" & _
																 If(FinishedOnTextBoxListener <> "", FinishedOnTextBoxListener & "(document.getElementById(eval(rapidSpellControls[currentlyChecking-1]+""_SpellChecker.textBoxID"")));", "") & _
																 ";}" & _
																 "if(currentlyChecking < rapidSpellControls.length && spellCheckFinished){" & Me.ID & "_RunSpellCheck(false);}" & _
																 " else {" & _
																 "checking = false;" & _
																 "if(" & objectToPopUp & " && " & _closeWindowWhenFinished.ToString().ToLower() & ")" & objectToPopUp & ".close();" & _
																 "currentlyChecking=0;" & _
																  finishText & listenerLine & postbackCall & _
																 "}" & _
																 "}" & _
																 postbackFunction & _
																 "</script>"

			' Without inline entries, the startup script calls RunSpellCheck(true) directly. The
			' key RSWM_STARTER lets the page register this start only once.
			If Not launchersAreValid AndAlso AutoLaunchWhenTextInvalid AndAlso Not collectionContainsInline Then
				Page.RegisterStartupScript("RSWM_STARTER", "<script type='text/javascript'>" & Me.ID & "_RunSpellCheck(true);</script>")
			ElseIf Not launchersAreValid AndAlso AutoLaunchWhenTextInvalid AndAlso collectionContainsInline Then
				' With inline entries, the call is added as a string to the client array
				' rsw_aux_oninit_handlers and not run directly.
				Page.RegisterStartupScript("RSWM_STARTER", "<script type='text/javascript'>" & "rsw_aux_oninit_handlers[rsw_aux_oninit_handlers.length]='" & Me.ID & "_RunSpellCheck(true)'" & ";</script>")
			End If

			Return controlClientScript
		End Function

		''' <summary>
		''' OnPreRender override
		''' </summary>
		''' <param name="e">EventArgs</param>
		''' <remarks>OnPreRender</remarks>
		Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
			' The script is built here, and not in RenderContents, because RegisterStartupScript
			' must be called before the page renders. RenderContents writes the stored result.
			controlClientScript = getControlClientScript()

			MyBase.OnPreRender(e)
		End Sub

#End Region

#Region " IPostBackEventHandler Implementation "
		''' <summary>
		''' The event argument is ignored. Any postback aimed at this control raises Finish.
		''' </summary>
		Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
			OnFinish(New EventArgs())
		End Sub

		''' <summary>
		''' The method that raises the Finish event
		''' </summary>
		''' <param name="e">Nothing</param>
		''' <remarks>The method that raises the Finish event</remarks>
		Protected Overridable Sub OnFinish(ByVal e As EventArgs)
			'This event will be processed AFTER the client-side script has finished
			RaiseEvent Finish(Me, e)
		End Sub

#End Region

#Region " WebControls.WebControl Implementation "

		''' <summary>
		''' Renders the control to the specified HtmlTextWriter.
		''' </summary>
		''' <param name="output">The HtmlTextWriter that represents the output stream to render HTML content on the client.</param>
		''' <remarks>Control is rendered by the web server to the client.</remarks>
		Protected Overrides Sub RenderContents(ByVal output As HtmlTextWriter)
			' buttonClick=true resets the index to 0, or focuses a popup that is already open, so
			' the sequence always starts from the first launcher.
			Dim startScript As [String] = Me.ID & "_RunSpellCheck(true)"
			_button.Attributes.Add("onClick", startScript)

			' The script is written before the button, so the functions the button calls are
			' already defined.
			output.Write(controlClientScript)

			If _showButton Then
				' The RSButton is used only when no mouse-out image is set. The mouse-out image is
				' the only required image; the other two fall back to it.
				If _buttonImages(0) Is Nothing OrElse _buttonImages(0).Equals("") Then
					_button.RenderControl(output)
				Else

					Dim tabIndexString As String = ""
					' The tab index is written only when it is above 0. The value comes from
					' _button, which the TabIndex setter keeps in sync.
					If _button.TabIndex > 0 Then tabIndexString = "TabIndex=" & _button.TabIndex

					' Preloads three Image objects named from ClientID. The anchor's mouse
					' handlers swap the src between them. A missing Over or Down URL reuses the
					' Out URL.
					output.Write("<script>" & _
											 Me.ClientID & "Out=new Image();" & _
											 Me.ClientID & "Out.src=""" & _buttonImages(0) & """;" & _
											 Me.ClientID & "Over=new Image();" & _
											 Me.ClientID & "Over.src=""" & If(_buttonImages(1) IsNot Nothing, _buttonImages(1), _buttonImages(0)) & """;" & _
											 Me.ClientID & "Down=new Image();" & _
											 Me.ClientID & "Down.src=""" & If(_buttonImages(2) IsNot Nothing, _buttonImages(2), _buttonImages(0)) & """;" & _
											 "</script>")

					' href="#stayhere" keeps the anchor clickable, while onClick starts the check.
					output.Write("<a href=""#stayhere""  onClick=""" & startScript & """ " & tabIndexString & "><img border='0' src=""" & _buttonImages(0) & """ onMouseOver=""this.src=" & Me.ClientID & "Over.src"" onMouseOut=""this.src=" & Me.ClientID & "Out.src"" onMouseDown=""this.src=" & Me.ClientID & "Down.src"" onMouseUp=""this.src=" & Me.ClientID & "Over.src""></a>")
				End If
			End If
		End Sub

		''' <summary>
		''' Rendered content for design time
		''' </summary>
		''' <param name="output"></param>
		''' <remarks>Rendered content for design time</remarks>
		Public Sub RenderForDesign(ByVal output As HtmlTextWriter)
			' Designer preview only: it writes no script, so the rollover handlers refer to images
			' that do not exist at design time.
			If _showButton Then
				If _buttonImages(0) Is Nothing OrElse _buttonImages(0).Equals("") Then
					_button.RenderControl(output)
				Else
					output.Write("<a href=""#stayhere"" ><img border='0' src=""" & _buttonImages(0) & """ onMouseOver=""this.src=" & Me.ClientID & "Over.src"" onMouseOut=""this.src=" & Me.ClientID & "Out.src"" onMouseDown=""this.src=" & Me.ClientID & "Down.src"" onMouseUp=""this.src=" & Me.ClientID & "Over.src""></a>")
				End If
			Else
				' A small dashed placeholder keeps a hidden button visible and selectable on the
				' design surface.
				output.Write("<table border=0 style='border:1px dashed #aaaaaa;' cellpadding=01 cellspacing=0 height=8 width=8><tr><td><font face='arial' size=0 font color=#999999>RSWM</font></td></tr></table>")
			End If

		End Sub

#End Region

#Region " Instance Fields - All Properties "

		Private _autoLaunchWhenTextInvalid As Boolean = False
		Private _button As RSButton
		''' <summary>Array of length 3 containing images for Out= Item(0), Over= Item(1), Down= Item(2)</summary>
		Private _buttonImages() As [String] = New [String](2) {}
		Private _closeWindowWhenFinished As Boolean = True
		Private _finishedListener As [String] = ""
		Private _finishedOnTextBoxListener As [String] = ""
		Private _finishedText As [String] = "The Spelling Check Is Complete."
		Private _guiLanguage As LanguageType = LanguageType.ENGLISH
		Private _ignoreEmptyTextBoxes As Boolean = True
		Private _postBackOnFinish As Boolean = False
		''' <summary>
		''' Holds the IDs read by getControlClientScript. The setter can replace it with Nothing,
		''' and the script builder checks for that before looping.
		''' </summary>
		Private _rapidSpellWebLaunchers As RapidSpellWebLauncherCollection = New RapidSpellWebLauncherCollection()
		Private _showButton As Boolean = True
		Private _showFinishedMessage As Boolean = True
		Private _sslFriendly As Boolean = False
		Private _startedOnTextBoxListener As [String] = ""
		Private _tabIndex As Int16 = 0
		Private _useSmoothTransitions As Boolean = True
		Private _windowHeight As Int32 = 400
		Private _windowWidth As Int32 = 370
		''' <summary>
		''' A negative WindowX or WindowY leaves left= or top= out of the window.open features, so
		''' the browser chooses the position.
		''' </summary>
		Private _windowX As Int32 = 100
		Private _windowY As Int32 = 100

		''' <summary>
		''' Called by the constructor and the GuiLanguage setter. It overwrites both the button
		''' caption and _finishedText, so a custom FinishedText must be set after GuiLanguage or it
		''' is replaced.
		''' </summary>
		Private Sub updateUIText()
			_button.Value = CultureText.Get("Check Spelling", _guiLanguage)

			_finishedText = CultureText.Get("The Spelling Check Is Complete.", _guiLanguage)
		End Sub
#End Region

#Region " Instance Properties A-Z "
		<Category("Validator"), Description("Whether to start the spell check automatically when constituent launchers are IsValid=false."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AutoLaunchWhenTextInvalid() As Boolean
			Get
				Return _autoLaunchWhenTextInvalid
			End Get
			Set(ByVal Value As Boolean)
				_autoLaunchWhenTextInvalid = Value
			End Set
		End Property

		<Category("Appearance"), Description("The check spelling button."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public ReadOnly Property Button() As RSButton
			Get
				Return _button
			End Get
		End Property


		<Category("Appearance"), Description("The button image URL. This is for mouse down (click) and is optional."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ButtonImageMouseDown() As [String]
			Get
				Return _buttonImages(2)
			End Get
			Set(ByVal Value As [String])
				_buttonImages(2) = Value
			End Set
		End Property


		<Category("Appearance"), Description("The button image URL. This is for mouse out (ie. not mouse over) and is optional."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ButtonImageMouseOut() As [String]
			Get
				Return _buttonImages(0)
			End Get
			Set(ByVal Value As [String])
				_buttonImages(0) = Value
			End Set
		End Property


		<Category("Appearance"), Description("The button image URL. This is for mouse over and is optional."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ButtonImageMouseOver() As [String]
			Get
				Return _buttonImages(1)
			End Get
			Set(ByVal Value As [String])
				_buttonImages(1) = Value
			End Set
		End Property


		<Category("Behavior"), Description("Whether to close the popup at the end of the spell check."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property CloseWindowWhenFinished() As Boolean
			Get
				Return _closeWindowWhenFinished
			End Get
			Set(ByVal Value As Boolean)
				_closeWindowWhenFinished = Value
			End Set
		End Property


		'Disabled in favor of ControlClientScript
		Public Overrides Property EnableViewState() As Boolean
			Get
				' Always reports False, whatever value the setter passed to the base class.
				Return False
			End Get
			Set(ByVal Value As Boolean)
				MyBase.EnableViewState = Value
			End Set
		End Property


		<Category("Client Scripting"), Description("[Optional] The name of a JavaScript function (without brackets) that should be called when pop up spell checking is finished."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property FinishedListener() As [String]
			Get
				Return _finishedListener
			End Get
			Set(ByVal Value As [String])
				_finishedListener = Value
			End Set
		End Property


		<Category("Client Scripting"), Description("[Optional] The name of a JavaScript function (without brackets) that should be called when spell checking is finished, per text box. Function named here must have one argument which will receive the text box object that is being checked"), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property FinishedOnTextBoxListener() As [String]
			Get
				Return _finishedOnTextBoxListener
			End Get
			Set(ByVal Value As [String])
				_finishedOnTextBoxListener = Value
			End Set
		End Property


		<Category("Appearance-Text"), Description("The text displayed when the spell check finishes."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property FinishedText() As [String]
			Get
				Return _finishedText
			End Get
			Set(ByVal Value As [String])
				_finishedText = Value
			End Set
		End Property

		<Category("Appearance"), Description("The UI language."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property GuiLanguage() As LanguageType
			Get
				Return _guiLanguage
			End Get
			Set(ByVal Value As LanguageType)
				_guiLanguage = Value

				'update UI text
				updateUIText()
			End Set
		End Property


		<Category("Behavior"), Description("Whether to ignore text boxes that are empty."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property IgnoreEmptyTextBoxes() As Boolean
			Get
				Return _ignoreEmptyTextBoxes
			End Get
			Set(ByVal Value As Boolean)
				_ignoreEmptyTextBoxes = Value
			End Set
		End Property


		<Category("Behavior"), Description("Whether to post back to the server when the spell check finishes."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PostBackOnFinish() As Boolean
			Get
				Return _postBackOnFinish
			End Get
			Set(ByVal Value As Boolean)
				_postBackOnFinish = Value
			End Set
		End Property


		<Category("Behavior"), Description("The ID's (comma delimited - no spaces) of the RapidSpellWebLauncher/RapidSpellWInline controls to start when the button is clicked (can also be set to a container control such as DataGrid, which contains RapidSpellWebLauncher/RapidSpellWInline)."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property RapidSpellWebLaunchers() As RapidSpellWebLauncherCollection
			Get
				Return _rapidSpellWebLaunchers
			End Get
			Set(ByVal Value As RapidSpellWebLauncherCollection)
				_rapidSpellWebLaunchers = Value
			End Set
		End Property


		<Category("Appearance"), Description("Whether to show the launcher button (set to false to hide button/images).  The client-side code will be written regardless."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ShowButton() As Boolean
			Get
				Return _showButton
			End Get
			Set(ByVal Value As Boolean)
				' Shrinks the control's own box when the button is hidden. The client script is
				' still written, so other code can call <ID>_RunSpellCheck.
				If Not Value Then
					Width = 8
					Height = 0
				End If
				_showButton = Value
			End Set
		End Property


		<Category("Behavior"), Description("Whether to show the popup dialog at the end of the spell check."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ShowFinishedMessage() As Boolean
			Get
				Return _showFinishedMessage
			End Get
			Set(ByVal Value As Boolean)
				_showFinishedMessage = Value
			End Set
		End Property

		<Category("Behavior"), Description("Whether to run in SSL friendly mode, setting this to true prevents 'leaving secure site' warning messages in IE.  Requires a file called 'blank.html' in the same folder as this page  "), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(True)> _
		Public Property SSLFriendly() As Boolean
			Get
				Return _sslFriendly
			End Get
			Set(ByVal Value As Boolean)
				_sslFriendly = Value
			End Set
		End Property


		<Category("Client Scripting"), Description("[Optional] The name of a JavaScript function (without brackets) that should be called when spell checking is started, per text box. Function named here must have one argument which will receive the text box object that is being checked"), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property StartedOnTextBoxListener() As [String]
			Get
				Return _startedOnTextBoxListener
			End Get
			Set(ByVal Value As [String])
				_startedOnTextBoxListener = Value
			End Set
		End Property


		<Category("Behavior"), Description("The tab order of the control."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overrides Property TabIndex() As Int16
			Get
				Return _tabIndex
			End Get
			Set(ByVal Value As Int16)
				_tabIndex = Value
				' The value is copied to the button because the rendered RSButton and the image
				' anchor both read _button.TabIndex, not _tabIndex.
				_button.TabIndex = Value
			End Set
		End Property


		<Category("Behavior"), Description("Whether to transition between text boxes smoothly, set to false for v2 behavior"), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property UseSmoothTransitions() As Boolean
			Get
				Return _useSmoothTransitions
			End Get
			Set(ByVal Value As Boolean)
				' When true, rsw_mult_use_update is set for popup steps after the first, and only
				' while popUpCheckSpelling runs, then cleared straight away.
				_useSmoothTransitions = Value
			End Set
		End Property


		<Category("Layout"), Description("Sets the window height (in pixels), when used in Mode=popup."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowHeight() As Int32
			Get
				Return _windowHeight
			End Get
			Set(ByVal Value As Int32)
				' Applies only to the popup opened for 'L' entries. The height and width are
				' always written into the window.open features.
				_windowHeight = Value
			End Set
		End Property


		<Category("Layout"), Description("Sets the window width (in pixels), when used in Mode=popup."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowWidth() As Int32
			Get
				Return _windowWidth
			End Get
			Set(ByVal Value As Int32)
				_windowWidth = Value
			End Set
		End Property


		<Category("Layout"), Description("Sets the window X position (in pixels), when used in Mode=popup."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowX() As Int32
			Get
				Return _windowX
			End Get
			Set(ByVal Value As Int32)
				_windowX = Value
			End Set
		End Property


		<Category("Layout"), Description("Sets the window Y position (in pixels), when used in Mode=popup."), NotifyParentProperty(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property WindowY() As Int32
			Get
				Return _windowY
			End Get
			Set(ByVal Value As Int32)
				_windowY = Value
			End Set
		End Property
#End Region

	End Class
End Namespace
