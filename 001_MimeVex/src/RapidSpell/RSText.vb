' Wraps an HTML input element as a server control and adds WebControl-style appearance properties.
' All of those properties read and write one private Style object. Render hands that object,
' together with the control's own CSS style collection, to StyleCSSStyleCollectionMerger before
' the element is written. CssClass decides the class attribute at render time, while TabIndex
' writes its attribute as soon as it is set. The base class handles the value and the rest of the
' markup.
Namespace RapidSpell

	<System.Web.UI.ControlBuilder(GetType(RSGenericBuilder))> _
	Public Class RSText
		Inherits System.Web.UI.HtmlControls.HtmlInputText

		''' <summary>
		''' Backing store for every style property below; it must exist before any of them or Render
		''' is used.
		''' </summary>
		Private _style As System.Web.UI.WebControls.Style
		''' <summary>
		''' Kept only to answer the getter; the page gets a tab index attribute only after the
		''' setter has run.
		''' </summary>
		Private _tabIndex As Short = 0

		Public Sub New()
			_style = New System.Web.UI.WebControls.Style()
		End Sub
		''' <summary>
		''' Passes the input type, such as "password", to the base element; like the parameterless
		''' constructor, it must also create _style.
		''' </summary>
		Public Sub New(ByVal type As String)
			MyBase.New(type)

			_style = New System.Web.UI.WebControls.Style()
		End Sub

		Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)

			' Runs on every render with the kept style object and the control's CSS style
			' collection, ahead of the class attribute logic and the base rendering.
			StyleCSSStyleCollectionMerger.SetCollection(_style, Me.Style)
			' A CssClass of Nothing or "" removes any class attribute, including one written
			' directly in markup; otherwise CssClass replaces it.
			If Not (CssClass Is Nothing) AndAlso CssClass <> "" Then
				'we need to do a put
				Attributes.Item("class") = CssClass
			Else
				'remove the class
				Attributes.Remove("class")
			End If

			' The base writes the input tag with the attributes as they stand after the steps
			' above.
			MyBase.Render(output)
		End Sub

#Region "Style Properties"
		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the background color of the Web server control.")> _
		Public Property BackColor() As System.Drawing.Color
			Get
				Return _style.BackColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				' Like every style setter here, this only changes _style; the output sees the
				' change at the next Render.
				_style.BackColor = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the border color of the Web server control.")> _
		Public Property BorderColor() As System.Drawing.Color
			Get
				Return _style.BorderColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				_style.BorderColor = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the border style of the Web server control.")> _
		Public Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
			Get
				Return _style.BorderStyle
			End Get
			Set(ByVal value As System.Web.UI.WebControls.BorderStyle)
				_style.BorderStyle = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the border width of the Web server control.")> _
		Public Property BorderWidth() As System.Web.UI.WebControls.Unit
			Get
				Return _style.BorderWidth
			End Get
			Set(ByVal value As System.Web.UI.WebControls.Unit)
				_style.BorderWidth = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("The CssClass of this control. ")> _
		Public Property CssClass() As String
			Get
				Return _style.CssClass
			End Get
			Set(ByVal value As String)
				_style.CssClass = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets the font properties associated with the Web server control."), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Font() As System.Web.UI.WebControls.FontInfo
			Get
				' Read-only: callers change the returned FontInfo in place, and the Content
				' serialization setting lets the designer persist its sub-properties.
				Return _style.Font
			End Get
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the foreground color of the Web server control.")> _
		Public Property ForeColor() As System.Drawing.Color
			Get
				Return _style.ForeColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				_style.ForeColor = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the height of the Web server control.")> _
  Public Property Height() As System.Web.UI.WebControls.Unit
			Get
				Return _style.Height
			End Get
			Set(ByVal value As System.Web.UI.WebControls.Unit)
				_style.Height = value
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Gets or sets the width of the Web server control.")> _
		Public Property Width() As System.Web.UI.WebControls.Unit
			Get
				Return _style.Width
			End Get
			Set(ByVal value As System.Web.UI.WebControls.Unit)
				_style.Width = value
			End Set
		End Property

#End Region
#Region "Custom Button Properties"


		<System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("The button tab index. "), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public Property TabIndex() As Short
			Get
				Return _tabIndex
			End Get
			Set(ByVal value As Short)
				_tabIndex = value
				'Make sure we don't get any duplicates
				Attributes.Remove("TabIndex")
				' The Short is written as its decimal string, so a value of 3 renders as
				' TabIndex="3".
				Attributes.Add("TabIndex", System.Convert.ToString(_tabIndex))
			End Set
		End Property

		<System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("The text value. "), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property Value() As String
			Get
				' The override only attaches the designer attributes above; reading and writing go
				' straight to the base value.
				Return MyBase.Value
			End Get
			Set(ByVal value As String)
				MyBase.Value = value
			End Set
		End Property

#End Region

	End Class
End Namespace
