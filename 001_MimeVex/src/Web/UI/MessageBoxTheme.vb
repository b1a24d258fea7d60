' Serializable set of CSS class names and five button definitions that style a MessageBox,
' together with the generator of client-side JavaScript that recreates the theme in the browser.
' GetThemeJS first declares one messageBoxButton variable per button through InitButton. It then
' declares a messageBoxTheme variable that takes the six class names and those button variables,
' all named from UniqueThemeID. The owning MessageBox is excluded from serialization, yet
' UniqueThemeID reads its ClientID. Parent must therefore be assigned again after deserialization,
' before any script is generated.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI
	<System.Serializable()> Public Class MessageBoxTheme
		<NonSerialized()> Dim _Parent As MessageBox
		Dim _Name As String
		Dim _BodyClass As String
		Dim _TitleClass As String
		Dim _MessageClass As String
		Dim _InputBoxClass As String
		Dim _InputBoxAreaClass As String
		Dim _ButtonsAreaClass As String
		'##############################################
		'## Buttons
		'##############################################
		Dim _Button1 As MessageBoxThemeButton
		Dim _Button2 As MessageBoxThemeButton
		Dim _Button3 As MessageBoxThemeButton
		Dim _Button4 As MessageBoxThemeButton
		Dim _ButtonClose As MessageBoxThemeButton

		'##############################################
		'## Properties and methods
		'##############################################
		Friend ReadOnly Property UniqueThemeID() As String
			Get
				' The result is used as a JavaScript variable prefix. Every character that is not a
				' letter, digit, underscore or $ is replaced, so a theme "Blue Sky" gives "<ClientID>_Blue_Sky".
				Return _Parent.ClientID & "_" & System.Text.RegularExpressions.Regex.Replace(_Name, "[^\w$]", "_")
			End Get
		End Property
		''' <summary>
		''' Name feeds UniqueThemeID, so renaming a theme also renames every JavaScript variable it
		''' generates.
		''' </summary>
		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal Value As String)
				_Name = Value
			End Set
		End Property
		Friend Property Parent() As MessageBox
			Get
				Return _Parent
			End Get
			Set(ByVal Value As MessageBox)
				_Parent = Value
			End Set
		End Property
		Public Property BodyClass() As String
			Get
				Return _BodyClass
			End Get
			Set(ByVal Value As String)
				_BodyClass = Value
			End Set
		End Property
		Public Property TitleClass() As String
			Get
				Return _TitleClass
			End Get
			Set(ByVal Value As String)
				_TitleClass = Value
			End Set
		End Property
		Public Property MessageClass() As String
			Get
				Return _MessageClass
			End Get
			Set(ByVal Value As String)
				_MessageClass = Value
			End Set
		End Property
		Public Property InputBoxClass() As String
			Get
				Return _InputBoxClass
			End Get
			Set(ByVal Value As String)
				_InputBoxClass = Value
			End Set
		End Property
		Public Property InputBoxAreaClass() As String
			Get
				Return _InputBoxAreaClass
			End Get
			Set(ByVal Value As String)
				_InputBoxAreaClass = Value
			End Set
		End Property
		Public Property ButtonsAreaClass() As String
			Get
				Return _ButtonsAreaClass
			End Get
			Set(ByVal Value As String)
				_ButtonsAreaClass = Value
			End Set
		End Property
		''' <summary>
		''' Read-only: the five button objects are created once in the constructor, and callers
		''' change their settings rather than replace them.
		''' </summary>
		Public ReadOnly Property Button1() As MessageBoxThemeButton
			Get
				Return _Button1
			End Get
		End Property
		Public ReadOnly Property Button2() As MessageBoxThemeButton
			Get
				Return _Button2
			End Get
		End Property
		Public ReadOnly Property Button3() As MessageBoxThemeButton
			Get
				Return _Button3
			End Get
		End Property
		Public ReadOnly Property Button4() As MessageBoxThemeButton
			Get
				Return _Button4
			End Get
		End Property
		Public ReadOnly Property ButtonClose() As MessageBoxThemeButton
			Get
				Return _ButtonClose
			End Get
		End Property

		''' <summary>
		''' Friend, so only this assembly creates themes. Each button is built with its own
		''' MessageBoxButtons identity, which InitButton later writes as a number.
		''' </summary>
		Friend Sub New(ByVal ThemeName As String, ByVal Parent As MessageBox)
			_Name = ThemeName
			_Button1 = New MessageBoxThemeButton(MessageBoxButtons.Button1)
			_Button2 = New MessageBoxThemeButton(MessageBoxButtons.Button2)
			_Button3 = New MessageBoxThemeButton(MessageBoxButtons.Button3)
			_Button4 = New MessageBoxThemeButton(MessageBoxButtons.Button4)
			_ButtonClose = New MessageBoxThemeButton(MessageBoxButtons.ButtonClose)
			_Parent = Parent
		End Sub
		''' <summary>
		''' Maps a MessageBoxButtons value to the matching button; a value other than the five
		''' handled here returns Nothing.
		''' </summary>
		Public Function GetButton(ByVal Button As MessageBoxButtons) As MessageBoxThemeButton
			If Button = MessageBoxButtons.Button1 Then
				Return Me.Button1
			Else
				If Button = MessageBoxButtons.Button2 Then
					Return Me.Button2
				Else
					If Button = MessageBoxButtons.Button3 Then
						Return Me.Button3
					Else
						If Button = MessageBoxButtons.Button4 Then
							Return Me.Button4
						Else
							If Button = MessageBoxButtons.ButtonClose Then
								Return Me.ButtonClose
							End If
						End If
					End If
				End If
			End If
			Return Nothing
		End Function
		Friend Function GetThemeJS() As String
			Dim oStrJS As New System.Text.StringBuilder
			'Now, make the theme and it's buttons
			oStrJS.Append("// Create theme " & _Name & vbCrLf)
			' Button variables are declared before the theme because the messageBoxTheme call
			' below refers to them by name. The close button uses the suffix Close, matching the
			' _cmdClose argument at the end.
			oStrJS.Append(InitButton(_Button1, "Button1"))
			oStrJS.Append(InitButton(_Button2, "Button2"))
			oStrJS.Append(InitButton(_Button3, "Button3"))
			oStrJS.Append(InitButton(_Button4, "Button4"))
			oStrJS.Append(InitButton(_ButtonClose, "Close"))
			'Now that we have the buttons, assign them to the theme and build the theme object
			oStrJS.Append("var ")
			' With ClientID mb1 and theme Blue Sky, this produces var mb1_Blue_Sky = new
			' messageBoxTheme('...', ..., mb1_Blue_Sky_cmdButton1, ..., mb1_Blue_Sky_cmdClose).
			' The class names are quoted, and the buttons are passed as variables.
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append(" = new messageBoxTheme('")
			oStrJS.Append(_BodyClass)
			oStrJS.Append("', '")
			oStrJS.Append(_TitleClass)
			oStrJS.Append("', '")
			oStrJS.Append(_MessageClass)
			oStrJS.Append("', '")
			oStrJS.Append(_InputBoxClass)
			oStrJS.Append("', '")
			oStrJS.Append(_InputBoxAreaClass)
			oStrJS.Append("', '")
			oStrJS.Append(_ButtonsAreaClass)
			oStrJS.Append("', ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmdButton1, ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmdButton2, ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmdButton3, ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmdButton4, ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmdClose)")
			Return oStrJS.ToString
		End Function

		''' <summary>
		''' Builds one declaration of the form var mb1_Blue_Sky_cmdButton1 = new
		''' messageBoxButton(&lt;id&gt;, text, img, over, down, class), naming it from UniqueThemeID
		''' plus _cmd plus bName.
		''' </summary>
		Private Function InitButton(ByVal btn As MessageBoxThemeButton, ByVal bName As String) As String
			Dim oStrJS As New System.Text.StringBuilder
			oStrJS.Append("var ")
			oStrJS.Append(Me.UniqueThemeID)
			oStrJS.Append("_cmd")
			oStrJS.Append(bName)
			oStrJS.Append(" = new messageBoxButton(")
			' The button's enum identity is written as its integer value.
			oStrJS.Append(Convert.ToInt32(btn.ID)).ToString()
			oStrJS.Append(", ")
			' The text, image paths and class name are appended as they are, with no quotes added
			' here, so each JS-prefixed property must already produce a JavaScript expression.
			oStrJS.Append(btn.JSText)
			oStrJS.Append(", ")
			oStrJS.Append(btn.JSImgPath)
			oStrJS.Append(", ")
			oStrJS.Append(btn.JSImgOverPath)
			oStrJS.Append(", ")
			oStrJS.Append(btn.JSImgDownPath)
			oStrJS.Append(", ")
			oStrJS.Append(btn.JSClassName)
			oStrJS.Append(");")
			' Each button declaration ends with a line break, so the declarations stack one per
			' line ahead of the theme variable.
			oStrJS.Append(vbCrLf)
			Return oStrJS.ToString
		End Function

	End Class
End Namespace
