' Produces design-time HTML for a RichSlider by choosing a designer renderer from its orientation
' and rendering it into a string. When a property changes, the designer validates the properties
' before the base designer handles the change.
Imports MimeVex.Web.UI.Renderers
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.IO

Namespace Web.UI.Design
	''' <summary>
	''' Design-time support for the rich slider control.
	''' </summary>
Public Class RichSliderDesigner
	Inherits ControlDesigner
	Public Overrides Function GetDesignTimeHtml() As String
		Try
			Dim c As RichSlider = CType(MyBase.Component, RichSlider)
			Dim renderer As RichSliderRenderer

			' Any orientation other than Vertical uses the horizontal designer renderer.
			If c.Orientation = SliderOientation.Vertical Then
				renderer = New DesignerVerticalRenderer(c)
			Else
				renderer = New DesignerHorizontalRenderer(c)
			End If

			Using sr As New StringWriter()
				Dim writer As New HtmlTextWriter(sr)
				renderer.Render(writer)
				Return sr.ToString()
			End Using
		Catch ex As Exception
			' On any failure the exception text is returned, so the designer shows it in place of
			' the control's markup.
			Return ex.ToString()
		End Try
	End Function

	Public Overrides Sub OnComponentChanged(ByVal sender As Object, ByVal ce As System.ComponentModel.Design.ComponentChangedEventArgs)
		RichSlider.ValidateProperties(TryCast(Component, RichSlider))
		MyBase.OnComponentChanged(sender, ce)
	End Sub
End Class
End Namespace
