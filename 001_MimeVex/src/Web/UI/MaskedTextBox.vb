#Region " Imports "

Imports System
Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports System.Text.RegularExpressions
Imports MimeVex.Web.UI.MUtil

#End Region

Namespace Web.UI

   ''' <summary>
   ''' The MaskedTextBox web control renders a textbox with a client side input mask and validation.
   ''' </summary>
   <System.Web.UI.ToolboxData("<{0}:MaskedTextBox runat=server></{0}:MaskedTextBox>"), Designer(GetType(MimeVex.Web.UI.Design.MaskedTextBoxDesigner)), DefaultProperty("Text"), System.Drawing.ToolboxBitmap(GetType(MaskedTextBox), "Ico.MaskedTextBox.bmp")> _
   Public Class MaskedTextBox
      Inherits System.Web.UI.WebControls.WebControl


#Region " Constructor "

      ''' <summary>
      ''' The Mask setter checks each character against m_allowedChars, so this list and the text in
      ''' m_charString must list the same characters. Otherwise the exception message misleads.
      ''' </summary>
      Public Sub New()
         'populate allowed chars first
         m_allowedChars.Add("C")
         m_allowedChars.Add("c")
         m_allowedChars.Add("9")
         m_allowedChars.Add("@")
         m_allowedChars.Add("$")
         m_allowedChars.Add("%")
         m_allowedChars.Add("(")
         m_allowedChars.Add(")")
         m_allowedChars.Add("-")
         m_allowedChars.Add("{")
         m_allowedChars.Add("}")
         m_allowedChars.Add("[")
         m_allowedChars.Add("]")
         m_allowedChars.Add(";")
         m_allowedChars.Add(":")
         m_allowedChars.Add("'")
         ' Chr returns a Char, so it is joined with "" to store a String like every other entry.
         ' The Mask setter calls Contains with a String, and a boxed Char would never equal it.
         m_allowedChars.Add(Chr(34) & "")
         m_allowedChars.Add(",")
         m_allowedChars.Add(".")
         m_allowedChars.Add("/")
         m_allowedChars.Add("_")
         m_allowedChars.Add("=")
         m_allowedChars.Add("+")
         ' The space is allowed so masks such as "(999) 999-9999" pass the check.
         m_allowedChars.Add(" ")

         ' The children exist from construction, so m_tb and the validators are never Nothing.
         ' CreateChildControls only names them and adds them to the tree.
         m_span = New HtmlGenericControl("span")
         m_tb = New TextBox
         m_regEx = New RegularExpressionValidator
         m_reqVal = New RequiredFieldValidator
      End Sub

#End Region

#Region " Events "

      ''' <summary>
      ''' Occurs when the text changes
      ''' </summary>
      Public Custom Event TextChanged As EventHandler
         AddHandler(ByVal value As EventHandler)
            ' Handlers live in the control's EventHandlerList under the TextChangedEvent key, so
            ' OnTextChanged finds them without a delegate field.
            Me.Events.AddHandler(TextChangedEvent, value)
         End AddHandler
         RemoveHandler(ByVal value As EventHandler)
            Me.Events.RemoveHandler(TextChangedEvent, value)
         End RemoveHandler
         RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            Dim handler As EventHandler = CType(Me.Events(TextChangedEvent), EventHandler)
            If Not handler Is Nothing Then
               handler(sender, e)
            End If
         End RaiseEvent
      End Event

#End Region

#Region " Private Fields "

      ''' <summary>
      ''' Only the identity of this object matters. It is Shared so that every instance files its
      ''' handlers under the same key.
      ''' </summary>
      Private Shared ReadOnly TextChangedEvent As Object = New Object
      Private m_allowedChars As ArrayList = New ArrayList
      ''' <summary>
      ''' This text is shown when the Mask setter rejects a character. Keep it in step with the list
      ''' built in the constructor.
      ''' </summary>
      Private m_charString As String = "C, c, 9, @, $, %, (, ), -, {, }, [, ], ;, :, ', " & Chr(34) & ", , (comma), ., /, _, =, +, and a space"
      Private m_regEx As RegularExpressionValidator
      Private m_reqVal As RequiredFieldValidator
      Private m_span As HtmlGenericControl
      Private m_tb As TextBox
      ''' <summary>
      ''' This is Nothing until ValidatorStyle first runs, so read the style through that property,
      ''' not this field.
      ''' </summary>
      Private m_validatorStyle As System.Web.UI.WebControls.Style

#End Region

#Region " Methods "

      ''' <summary>
      ''' Returns the text with all characters except letters and digits removed.
      ''' </summary>
      Public Function GetRawText() As String
         ' Only ASCII letters and digits survive. For example, "(555) 123-4567" gives
         ' "5551234567", and accented letters are dropped too.
         Dim rawText As String = Text
         Dim re As Regex = New Regex("[^a-zA-Z0-9]")
         Return re.Replace(rawText, "")
      End Function

#Region " Overridden "

      ''' <summary>
      ''' Creates the contained span, textbox and validators.
      ''' </summary>
      Protected Overrides Sub CreateChildControls()
         ' The inner text box takes the ID the page author gave, and this control gets "_Control"
         ' appended. For example, ID "Phone" gives span "Phone_Container", text box "Phone" and
         ' outer control "Phone_Control". Both reads of Me.ID must come before the rename.
         m_span.ID = Me.ID & "_Container"
         m_tb.ID = Me.ID
         Me.ID = Me.ID & "_Control"
         m_span.Controls.Add(m_tb)
         ' Forwards the inner text box's change to this control's TextChanged event.
         AddHandler m_tb.TextChanged, AddressOf Textbox_TextChanged
         ' The validators find their target by the text box ID, so this must follow the rename
         ' above.
         m_regEx.ControlToValidate = m_tb.ID
         ' IsRequired is read only here. Children are built in OnInit, so it must be set before
         ' then, for example in markup. A later change does not add or remove the validator.
         If IsRequired Then
            m_reqVal.ControlToValidate = m_tb.ID
            m_span.Controls.Add(m_reqVal)
         End If
         m_span.Controls.Add(m_regEx)
         Me.Controls.Add(m_span)
      End Sub

      ''' <summary>
      ''' Restores view-state information from a previous page request that was 
      ''' saved by the SaveViewState method.
      ''' </summary>
      ''' <param name="savedState">State saved by a previous call to SaveViewState.</param>
      Protected Overrides Sub LoadViewState(ByVal savedState As Object)
         ' The layout matches SaveViewState: index 0 is the base state and index 1 is the
         ' ValidatorStyle state.
         If Not savedState Is Nothing Then
            Dim myState As Object() = CType(savedState, Object())

            If Not myState(0) Is Nothing Then
               MyBase.LoadViewState(myState(0))
            End If

            If Not myState(1) Is Nothing Then
               DirectCast(ValidatorStyle, IStateManager).LoadViewState(myState(1))
            End If
         End If

      End Sub

      Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
         MyBase.OnInit(e)

         ' Children are built during Init so the text box is in the tree before view state and
         ' postback data load. That lets it restore its Text and raise TextChanged.
         EnsureChildControls()
      End Sub

      ''' <summary>
      ''' Performs pre-render operations.
      ''' </summary>
      ''' <param name="e">An <see cref="EventArgs" /> containing data relating to the event.</param>
      Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
         ' The author's attributes when they set an onfocus handler, which the mask's handler is
         ' then appended to. Otherwise an onfocus left from an earlier request is replaced.
         Dim o As System.Web.UI.AttributeCollection = If(Attributes("onfocus") Is Nothing, Nothing, Attributes)

         'obtain the style info stored in the Attributes object
         'assign the style info to the container and clear the attributes
         For Each key As String In Attributes.CssStyle.Keys
            ' Inline CSS moves to the wrapping span so it applies to the text box and validators
            ' together. It is cleared so CopyBaseAttributes below does not also copy it onto the
            ' text box.
            m_span.Attributes.CssStyle.Add(key, Me.Attributes.CssStyle.Item(key))
         Next
         Attributes.CssStyle.Clear()

         'asign properties to wrapping textbox
         m_tb.Enabled = Enabled
         m_tb.BackColor = BackColor
         m_tb.BorderColor = BorderColor
         m_tb.BorderStyle = BorderStyle
         m_tb.BorderWidth = BorderWidth
         m_tb.CssClass = CssClass
         m_tb.EnableViewState = EnableViewState
         m_tb.ForeColor = ForeColor
         m_tb.Height = Height
         m_tb.MaxLength = MaxLength
         m_tb.TabIndex = TabIndex
         ' The text box is always single-line, whatever else is set.
         m_tb.TextMode = TextBoxMode.SingleLine
         m_tb.Visible = Visible
         m_tb.Width = Width
         m_tb.AutoPostBack = AutoPostBack
         m_tb.ReadOnly = [ReadOnly]

         'nonstandard style attributes cannot be passed to the contained 
         'textbox control's style attribute collection, therefore copy them
         m_tb.CopyBaseAttributes(Me)

         'setup the reg ex validator
         m_regEx.ValidationExpression = ValidationExpression
         ' MergeStyle only fills style values the validator has not set itself, so settings made
         ' directly on a validator win over ValidatorStyle.
         m_regEx.MergeStyle(ValidatorStyle)
         m_regEx.ErrorMessage = ErrorMessage
         m_regEx.Text = ErrorText
         ' Dynamic display makes the message take no space until it is shown.
         m_regEx.Display = ValidatorDisplay.Dynamic

         'setup the required field validator
         m_reqVal.MergeStyle(ValidatorStyle)
         m_reqVal.ErrorMessage = RequiredErrorMessage
         m_reqVal.Text = RequiredErrorText
         m_reqVal.Display = ValidatorDisplay.Dynamic

         ' A disabled, hidden validator neither renders script nor validates on the server.
         If Validate AndAlso ValidationExpression.Length > 0 Then
            m_regEx.Visible = True
            m_regEx.Enabled = True
         Else
            m_regEx.Visible = False
            m_regEx.Enabled = False
         End If

         'ASP.NET names controls automatically (ie: ctl2, ctl21...);
         'if no ID was given, derive one from the ClientID.
         If (Me.ID.Length = 0) OrElse (Me.ID Is Nothing) Then
            Me.ID = ClientID.Substring(ClientID.LastIndexOf("_ctl"))
         End If

         ' Exactly one of two script sets is chosen. An agent with neither "MSIE" nor "Gecko" gets
         ' no mask script and relies on server validation. Render makes the same test, so the two
         ' must stay in step.
         Dim userAgent As String = If(HttpContext.Current.Request.ServerVariables.Get("HTTP_USER_AGENT"), "")
         If userAgent.IndexOf("MSIE") >= 0 Then 'its IE browser
            ' ResolveUrl turns a "~/" path into one relative to the application root.
            ResourceHelper.RegisterScriptBlock(GetType(MaskedTextBox), Page, "MaskedTextBox", "SupportedIE", UseExternalResource, Page.ResolveUrl(ExternalResourcePath))

            'add paste functionality
            If Validate AndAlso ValidationExpression.Length > 0 Then
               ' The handler name embeds the text box ClientID and must match the function that
               ' BuildIEJS writes.
               m_tb.Attributes.Add("onpaste", "return MaskedTextBox_IE_" & m_tb.ClientID & "_Paste(event)")
            End If

            'add autofillmask functionality if not an Opera browser
            If AutoFillMask AndAlso userAgent.IndexOf("Opera") < 0 Then
               If m_tb.Attributes("onfocus") Is Nothing Then
                  m_tb.Attributes.Add("onfocus", "MaskedTextBox_IE_FocusMask(event);")
               Else
                  If Not o Is Nothing Then
                     m_tb.Attributes("onfocus") = m_tb.Attributes("onfocus") & "MaskedTextBox_IE_FocusMask(event);"
                  Else
                     m_tb.Attributes.Add("onfocus", "MaskedTextBox_IE_FocusMask(event);")
                  End If
               End If
            End If

            'set the autofill attribute unless Opera
            If userAgent.IndexOf("Opera") < 0 Then
               ' Boolean.ToString gives "True", so it is lowered to "true" or "false" to read as a
               ' script literal.
               m_tb.Attributes.Add("autofill", AutoFillMask.ToString.ToLower)
            End If

            'always add the mask attribute
            m_tb.Attributes.Add("mask", Mask)
         ElseIf userAgent.IndexOf("Gecko") >= 0 Then ''its NS/Mozilla browser
            ResourceHelper.RegisterScriptBlock(GetType(MaskedTextBox), Page, "MaskedTextBox", "SupportedNS", UseExternalResource, Page.ResolveUrl(ExternalResourcePath))

            'add key press verification functionality
            m_tb.Attributes.Add("onkeypress", "MaskedTextBox_NS_VerifyMask(event, '" & m_tb.ClientID & "', '" & Mask & "', " & AutoFillMask.ToString.ToLower & ");")

            'add autofillmask functionality
            If AutoFillMask Then
               If m_tb.Attributes("onfocus") Is Nothing Then
                  m_tb.Attributes.Add("onfocus", "MaskedTextBox_NS_FocusMask(event, '" & m_tb.ClientID & "', '" & Mask & "');")
               Else
                  If Not o Is Nothing Then
                     Dim onfocus As String = o("onfocus")
                     m_tb.Attributes("onfocus") = onfocus & "MaskedTextBox_NS_FocusMask(event, '" & m_tb.ClientID & "', '" & Mask & "');"
                  Else
                     m_tb.Attributes.Add("onfocus", "MaskedTextBox_NS_FocusMask(event, '" & m_tb.ClientID & "', '" & Mask & "');")
                  End If
               End If
            End If

            If Validate AndAlso ValidationExpression.Length > 0 Then
               If m_tb.Attributes("onchange") Is Nothing Then
                  ' The function name must match the one BuildNS6JS writes for this ClientID.
                  m_tb.Attributes.Add("onchange", "MaskedTextBox_NS_" + m_tb.ClientID + "_Change(event)")
               Else
                  m_tb.Attributes("onchange") = m_tb.Attributes("onchange") & "MaskedTextBox_NS_" + m_tb.ClientID + "_Change(event)"
               End If
            End If
         End If

         'call base method
         MyBase.OnPreRender(e)
      End Sub

      ''' <summary>
      ''' Raises the <see cref="TextChanged" /> event.
      ''' </summary>
      ''' <param name="e">An <see cref="EventArgs" /> containing data relating to the event.</param>
      Protected Overridable Sub OnTextChanged(ByVal e As EventArgs)
         ' Handlers always receive this control as sender, not the inner text box.
         If (Not (Me.Events) Is Nothing) Then
            Dim temp0 As EventHandler = CType(Me.Events(TextChangedEvent), EventHandler)
            If (Not (temp0) Is Nothing) Then
               temp0(Me, e)
            End If
         End If
      End Sub

      ''' <summary>
      ''' Renders the control to the specified HTML writer. 
      ''' </summary>
      ''' <param name="output"></param>
      Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
         ' Only the span is written, so this control's own tag and attributes never reach the
         ' page. The script is written after the span so the elements it looks up by id already
         ' exist.
         m_span.RenderControl(output)

         Dim userAgent As String = If(HttpContext.Current.Request.ServerVariables.Get("HTTP_USER_AGENT"), "")
         ' This browser test must match the one in OnPreRender, or the attributes would call
         ' functions that were never written.
         If userAgent.IndexOf("MSIE") >= 0 Then 'its IE browser
            output.Write(BuildIEJS())
         ElseIf userAgent.IndexOf("Gecko") >= 0 Then ''its NS/Mozilla browser
            output.Write(BuildNS6JS())
         End If

      End Sub

      ''' <summary>
      ''' Saves changes to the view state.
      ''' </summary>
      ''' <returns>The changes to the view state.</returns>
      Protected Overrides Function SaveViewState() As Object
         ' An upper bound of 1 gives two slots. LoadViewState reads them back in the same order.
         Dim aryState(1) As Object

         aryState(0) = MyBase.SaveViewState
         aryState(1) = DirectCast(ValidatorStyle, IStateManager).SaveViewState

         Return aryState
      End Function

      ''' <summary>
      ''' Sets the track state.
      ''' </summary>
      Protected Overrides Sub TrackViewState()
         MyBase.TrackViewState()
         ' The style starts tracking with the control, so changes made after Init are saved.
         DirectCast(ValidatorStyle, IStateManager).TrackViewState()
      End Sub

#End Region

#End Region

#Region " Private Functions "

      ''' <summary>
      ''' For Gecko browsers this writes a change handler that puts back the last valid value when a
      ''' new value fails the expression. An empty value is always accepted. The result is an empty
      ''' string when validation is off.
      ''' </summary>
      Private Function BuildNS6JS() As String
         Dim s As StringBuilder = New StringBuilder

         If Validate AndAlso ValidationExpression.Length > 0 Then
            'store the initial value and the change handler
            s.Append(vbLf & "<script language=""javascript"">" & vbLf)
            s.Append("var MaskedTextBox_NS_" & m_tb.ClientID & "_OldVal = '" & JsStringEncode(m_tb.Text) & "';" & vbLf)
            s.Append("function MaskedTextBox_NS_" & m_tb.ClientID & "_Change(e) {" & vbLf)
            s.Append(vbTab & "var val = e.target.value;" & vbLf)
            ' The expression is written as a script regex literal, so it must also be valid
            ' JavaScript regex syntax.
            s.Append(vbTab & "var re = /" & ValidationExpression & "/;" & vbLf)
            ' Without ^ and $ in the expression, test passes when any part of the value matches.
            s.Append(vbTab & "if(re.test(val) || val.length == 0)" & vbLf)
            s.Append(vbTab & vbTab & "MaskedTextBox_NS_" & m_tb.ClientID & "_OldVal = val;" & vbLf)
            s.Append(vbTab & "else" & vbLf)
            s.Append(vbTab & vbTab & "e.target.value = MaskedTextBox_NS_" & m_tb.ClientID & "_OldVal;" & vbLf)
            s.Append("}" & vbLf)
            s.Append("</script>" & vbLf)
         End If

         Return s.ToString
      End Function

      Private Shared Function JsStringEncode(ByVal value As String) As String
         If value Is Nothing Then
            Return String.Empty
         End If
         Dim sb As StringBuilder = New StringBuilder(value.Length)
         For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
               sb.Append(c)
            Else
               ' "x4" gives four lowercase hex digits, which always fit one 16-bit Char. A
               ' surrogate pair becomes two escapes.
               sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
         Next
         Return sb.ToString
      End Function

      ''' <summary>
      ''' The script block and the addEvent call are always written. The paste handler is added only
      ''' while validating.
      ''' </summary>
      Private Function BuildIEJS() As String
         Dim s As StringBuilder = New StringBuilder

         s.Append(vbLf & "<script language=""javascript"">" & vbLf)
         s.Append("MaskedTextBox_IE_addEvent('" & m_tb.ClientID & "');" & vbLf & vbLf)

         If Validate AndAlso ValidationExpression.Length > 0 Then
            s.Append("function MaskedTextBox_IE_" & m_tb.ClientID & "_Paste(e) {" & vbLf)
            s.Append(vbTab & "var pasteData = window.clipboardData.getData(""Text"");" & vbLf)
            s.Append(vbTab & "var re = /" & ValidationExpression & "/;" & vbLf)
            ' The whole field is replaced with the pasted text when that text matches or is empty.
            ' Returning false in both branches cancels the browser's own paste, so a non-matching
            ' paste is dropped.
            s.Append(vbTab & "if(re.test(pasteData) || pasteData.length == 0) {" & vbLf)
            s.Append(vbTab & vbTab & "event.srcElement.value = pasteData;" & vbLf)
            s.Append(vbTab & vbTab & "return false;" & vbLf)
            s.Append(vbTab & "} else" & vbLf)
            s.Append(vbTab & vbTab & "return false;" & vbLf & "}" & vbLf)
         End If

         s.Append("</script>" & vbLf)

         Return s.ToString
      End Function

      ''' <summary>
      ''' Raises the TextChanged event (via OnTextChanged) to indicate that the contents of the text box has changed.
      ''' </summary>
      ''' <param name="sender"></param>
      ''' <param name="e"></param>
      Private Sub Textbox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
         OnTextChanged(e)
      End Sub

#End Region

#Region " Properties "

      ''' <summary>
      ''' Gets or sets whether the default behavior is to replace the digits the user set as the mask.
      ''' </summary>
      ''' <value>True or False</value>
      <CategoryAttribute("Behavior"), Bindable(True), DefaultValue(True)> _
      Public Property [AutoFillMask]() As Boolean
         Get
            ' Unset means True, matching DefaultValue(True). Each getter default must equal its
            ' DefaultValue attribute, or the designer persists the wrong values.
            If ViewState("AutoFillMask") Is Nothing Then
               Return True
            Else : Return CType(ViewState("AutoFillMask"), Boolean)
            End If
         End Get
         Set(ByVal Value As Boolean)
            ViewState("AutoFillMask") = Value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets a value indicating whether to automatically post back to the server after the content within the TextBox control is changed.
      ''' </summary>
      ''' <remarks>The property provides access to the contained TextBox properties.</remarks>
      <CategoryAttribute("Behavior"), BindableAttribute(True), DefaultValueAttribute(False)> _
       Public Property AutoPostBack() As Boolean
         Get
            Return ((Not (ViewState("AutoPostBack")) Is Nothing) AndAlso CType(ViewState("AutoPostBack"), Boolean))
         End Get
         Set(ByVal value As Boolean)
            ViewState("AutoPostBack") = value
         End Set
      End Property

      ''' <summary>
      ''' This returns the inner text box's ClientID, so script and getElementById reach the input
      ''' element rather than the outer control.
      ''' </summary>
      <Browsable(False)> _
      Public Overrides ReadOnly Property ClientID() As String
         Get
            EnsureChildControls()
            Return m_tb.ClientID
         End Get
      End Property

      ''' <summary>
      ''' Get or set the client validation error message.
      ''' </summary>
      ''' <value>String representing the error message text.</value>
      ''' <remarks>
      ''' The value of this property is used as the default for <c>ErrorText</c>.
      ''' </remarks>
      <CategoryAttribute("Validation"), BindableAttribute(True), DefaultValueAttribute("Invalid Entry")> _
       Public Property ErrorMessage() As String
         Get
            If Not ViewState("ErrorMessage") Is Nothing Then
               Return CType(ViewState("ErrorMessage"), String)
            Else
               Return "Invalid Entry"
            End If
         End Get
         Set(ByVal Value As String)
            ViewState("ErrorMessage") = Value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the error text that is injected into the message area.
      ''' </summary>
      ''' <remarks>Defaults to the value in the <c>ErrorMessage</c> property</remarks>
      <CategoryAttribute("Validation"), BindableAttribute(True), DefaultValueAttribute("Invalid Entry")> _
       Public Property ErrorText() As String
         Get
            ' While unset, this follows the current ErrorMessage.
            If Not (ViewState("ErrorText")) Is Nothing Then
               Return CType(ViewState("ErrorText"), String)
            Else
               Return Me.ErrorMessage
            End If
         End Get
         Set(ByVal Value As String)
            ' An empty string stores a copy of ErrorMessage taken at that moment. After that,
            ' ErrorText no longer follows later ErrorMessage changes.
            If Value.Length > 0 Then
               ViewState("ErrorText") = Value
            Else
               ViewState("ErrorText") = Me.ErrorMessage
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the path for the external resource script file.
      ''' </summary>
      ''' <remarks>This path may be relative to the application.
      ''' You can use '~/' to reference the base directory.
      ''' </remarks>
      <Description("The path to the external resource javascript file."), Category("Appearance"), DefaultValue(""), Bindable(False)> _
      Public Overridable Property ExternalResourcePath() As String
         Get
            If ViewState("ExternalResourcePath") Is Nothing Then
               Return String.Empty
            End If
            Return CType(ViewState("ExternalResourcePath"), String)
         End Get
         Set(ByVal Value As String)
            ViewState("ExternalResourcePath") = Value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets a value indicating if the textbox is required to contain text.
      ''' </summary>
      ''' <value>True or False</value>
      ''' <remarks>If True a RequiredFieldValidator will be added.</remarks>
      <CategoryAttribute("Validation"), DefaultValue(False), Description("Indicates if a required field validator is added."), Bindable(False)> _
       Public Overridable Property IsRequired() As Boolean
         Get
            Dim s As Object = ViewState("IsRequired")
            Return (Not (s) Is Nothing) AndAlso CType(s, Boolean)
         End Get
         Set(ByVal Value As Boolean)
            ViewState("IsRequired") = Value
         End Set
      End Property

      ''' <summary>
      ''' Determines the mask as the user input is formatted
      ''' </summary>
      ''' <example>For a US phone number the mask could be "(999) 999-9999".
      ''' </example>
      <System.ComponentModel.CategoryAttribute("Appearance"), System.ComponentModel.DefaultValueAttribute(""), System.ComponentModel.Bindable(True)> _
      Public Property Mask() As String
         Get
            If ViewState("Mask") Is Nothing Then
               Return ""
            Else
               Return CType(ViewState("Mask"), String)
            End If
         End Get
         Set(ByVal Value As String)
            ' The whole value is checked before anything is stored, so a rejected mask leaves the
            ' previous one in place. An empty string clears the mask.
            If Value.Length > 0 Then
               'verify each character is allowed
               Dim i As Integer
               For i = 0 To Value.Length - 1

                  ' Convert.ToString of a Char gives a one-character String, which matches the
                  ' String entries in the list.
                  If Not m_allowedChars.Contains(Convert.ToString(Value.Chars(i))) Then 'unallowed char
                     Throw New ArgumentException("Mask can only contain these characters: " & m_charString)
                  End If
               Next

               ViewState("Mask") = Value
            Else
               ViewState("Mask") = ""
            End If
         End Set
      End Property

      ''' <summary>
      ''' Sets or gets the maximum number of characters that can be entered into the textbox.
      ''' </summary>
      <CategoryAttribute("Data"), BindableAttribute(True), DefaultValueAttribute(0)> _
      Public Property MaxLength() As Integer
         Get
            ' Zero is the default and means the text box has no length limit.
            If Not (ViewState("MaxLength")) Is Nothing Then
               Return CType(ViewState("MaxLength"), Integer)
            Else : Return 0
            End If
         End Get
         Set(ByVal Value As Integer)
            ViewState("MaxLength") = Value
         End Set
      End Property

      <DefaultValueAttribute(False), Category("Behavior"), BindableAttribute(False)> _
       Public Property [ReadOnly]() As Boolean
         Get
            Dim temp0 As Object = ViewState("ReadOnly")
            Return ((Not (temp0) Is Nothing) AndAlso CType(temp0, Boolean))
         End Get
         Set(ByVal Value As Boolean)
            ViewState("ReadOnly") = Value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the error message of the required field validator.
      ''' </summary>
      <CategoryAttribute("Validation"), DefaultValueAttribute("Field Required"), Description("The required field validator error message."), BindableAttribute(False)> _
       Public Overridable Property RequiredErrorMessage() As String
         Get
            Dim temp0 As Object = ViewState("RequiredErrorMessage")
            If Not (temp0) Is Nothing Then
               Return CType(temp0, String)
            End If
            Return "Field Required"
         End Get
         Set(ByVal Value As String)
            ViewState("RequiredErrorMessage") = Value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the error text displayed by the required field validator.
      ''' Defaults to the value in the RequiredErrorMessage property.
      ''' </summary>
      <CategoryAttribute("Validation"), DefaultValueAttribute("Field Required"), Description("The required field validator error text."), BindableAttribute(False)> _
       Public Overridable Property RequiredErrorText() As String
         Get
            ' While unset, this follows the current RequiredErrorMessage. Setting an empty string
            ' stores a copy of it taken at that moment.
            Dim temp0 As Object = ViewState("RequiredErrorText")
            If Not (temp0) Is Nothing Then
               Return CType(temp0, String)
            End If
            Return Me.RequiredErrorMessage
         End Get
         Set(ByVal Value As String)
            If Not (Value = "") Then
               ViewState("RequiredErrorText") = Value
            Else
               ViewState("RequiredErrorText") = Me.RequiredErrorMessage
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the text content of the control.
      ''' </summary>
      ''' <remarks>When validation is active, a value that does not match the validation expression is replaced by an empty string.</remarks>
      <CategoryAttribute("Data"), BindableAttribute(True), DefaultValueAttribute("")> _
       Public Overloads Property Text() As String
         Get
            ' The value lives in the text box, not in this control's ViewState. Posted text
            ' reaches it without passing through the setter below.
            EnsureChildControls()
            Return m_tb.Text
         End Get
         Set(ByVal Value As String)
            EnsureChildControls()
            ' Validate and ValidationExpression must be set before Text for this filter to apply.
            ' A non-match is stored as "" and not thrown. Match succeeds on any substring, so
            ' "\d{3}" accepts "ab123".
            If Validate AndAlso ValidationExpression.Length > 0 Then
               Dim result As Match = New Regex(ValidationExpression).Match(Value)
               If result.Success Then
                  m_tb.Text = Value
               Else
                  m_tb.Text = ""
               End If
            Else
               m_tb.Text = Value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the value indicating if the external resource is used instead of inline script
      ''' </summary>
      <Description("Indicates if the external resource javascript file is used instead of inline Javascript."), Category("Appearance"), DefaultValue(False), Bindable(False)> _
      Public Overridable Property UseExternalResource() As Boolean
         Get
            Dim s As Object = ViewState("UseExternalResource")
            Return (Not (s) Is Nothing) AndAlso CType(s, Boolean)
         End Get
         Set(ByVal Value As Boolean)
            ViewState("UseExternalResource") = Value
         End Set
      End Property

      <Category("Validation"), DefaultValueAttribute(False), BindableAttribute(True)> _
      Public Property [Validate]() As Boolean
         Get
            ' The ValidationExpression setter overwrites this value, so setting Validate first and
            ' the expression after undoes it.
            Return ((Not (ViewState("Validate")) Is Nothing) AndAlso CType(ViewState("Validate"), Boolean))
         End Get
         Set(ByVal value As Boolean)
            ViewState("Validate") = value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the regular expression the textbox will validate against.
      ''' </summary>
      ''' <remarks>When setting this property Validate will automatically be set to true unless
      ''' an empty string "" or String.Empty is passed in.</remarks>
      <CategoryAttribute("Validation"), BindableAttribute(True), DefaultValueAttribute("")> _
       Public Property ValidationExpression() As String
         Get
            If Not (ViewState("ValidationExpression")) Is Nothing Then
               Return CType(ViewState("ValidationExpression"), String)
            Else
               Return ""
            End If
         End Get
         Set(ByVal Value As String)
            ' This setter also sets Validate: on for a non-empty value, off for an empty one.
            ViewState("ValidationExpression") = Value
            'set validate to true if not empty string is being set
            If Value.Length <> 0 Then
               Me.Validate = True
            Else
               'set validate to false if empty string passed in
               Me.Validate = False
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gets a reference to the style of the validator
      ''' </summary>
      <CategoryAttribute("Style"),
      DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content),
      NotifyParentProperty(True),
      PersistenceModeAttribute(PersistenceMode.InnerProperty),
      BindableAttribute(False)> _
      Public Overridable ReadOnly Property ValidatorStyle() As Style
         Get
            ' The style is created on first use. The same instance is tracked, saved and reloaded
            ' in view state.
            If m_validatorStyle Is Nothing Then
               m_validatorStyle = New Style
            End If
            Return m_validatorStyle
         End Get
      End Property

#End Region

   End Class

End Namespace
