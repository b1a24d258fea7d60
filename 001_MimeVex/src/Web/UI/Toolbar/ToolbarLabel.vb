#Region " ToolbarLabel "
'********************************************************************************
' ToolbarLabel
' Description:	Performs all functions of base ToolbarItem but adds the ability
' to render text to the client browser.
'
' References:	ToolbarItem.vb
'
'********************************************************************************
#End Region

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Web.UI

Namespace Web.UI.Toolbar
	<ToolboxItem(False)> _
	Public Class ToolbarLabel
		Inherits ToolbarItem

		'Build a ToolbarLabel object instance using the base constructor
		Public Sub New()
			' Renders as a span element.
			MyBase.New(HtmlTextWriterTag.Span)
		End Sub

		<Category("Toolbar"), _
		Description("Rendered text"), _
		DefaultValue(""), _
		Localizable(True)> _
		Public Property Text() As String
			Get
				' Unset text reads as an empty string, matching the DefaultValue.
				Dim s As String = CType(ViewState("ItemText"), String)
				Return If(s IsNot Nothing, s, String.Empty)
			End Get
			Set(ByVal Value As String)
				ViewState("ItemText") = Value
			End Set
		End Property

		''' <summary>
		''' Text is written exactly as stored, ahead of whatever the base class renders.
		''' </summary>
		Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
			'Write the text property
			writer.Write(Text)

			'Call base renderContents() method to complete rendering
			MyBase.RenderContents(writer)
		End Sub

	End Class
End Namespace
