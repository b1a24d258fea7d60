' Holds a raw HTML layout string that is persisted as a tag attribute, with a control builder that
' keeps whitespace literals and maps no nested tag to a child control type. HtmlArray exposes the
' same text split into lines.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System
Imports System.Web.UI

Namespace RapidSpell
	Public Class LayoutBuilder
		Inherits ControlBuilder
		Public Overloads Overrides Function AllowWhitespaceLiterals() As Boolean
			Return True
		End Function

		''' <summary>
		''' Returning Nothing means nested tags are not matched to any child control type.
		''' </summary>
		Public Overloads Overrides Function GetChildControlType(ByVal tagName As String, ByVal attributes As System.Collections.IDictionary) As Type
			Return Nothing
		End Function

	End Class
	<ControlBuilderAttribute(GetType(LayoutBuilder))> _
	Public Class Layout
		Private _html As String = ""
		<Description("The Html layout."), Browsable(True), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Html() As String
			Get
				Return _html
			End Get
			Set(ByVal Value As String)
				_html = Value
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property HtmlArray() As String()
			Get
				' CR and LF are separate separators, so "a" CR LF "b" yields three entries: "a",
				' an empty string and "b".
				Return _html.Split(New Char() {Microsoft.VisualBasic.ControlChars.Cr, Microsoft.VisualBasic.ControlChars.Lf})
			End Get
		End Property

	End Class

End Namespace
