Imports System
Imports MimeVex.Web.UI.Util

Namespace Web.UI.Renderers
	''' <summary>
	''' Implementation of the slider control for Internet Explorer. In reality, the slider control works pretty well with all
	''' browsers.
	''' </summary>
	Friend Class IeVerticalRenderer
		Inherits VerticalRenderer
		Public Sub New(ByVal sliderControl As RichSlider)
			MyBase.New(sliderControl)
		End Sub

		''' <summary>
		''' The startup script key includes the ClientID, so each slider declares its own
		''' &lt;ClientID&gt;_ch array once. Every slider adds its ClientID to the client-side
		''' RichSliders array.
		''' </summary>
		Friend Overrides Sub RegisterClientScripts()
			ResourceHelper.RegisterClientScript(GetType(RichSlider), _sliderControl.Page, ResourceJavaScript.Ie)

			' register our javascript array
			_sliderControl.Page.RegisterArrayDeclaration("RichSliders", (String.Format("'{0}'", _sliderControl.ClientID)))

			' need this to keep these globals from missing
			_sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", "<script>var " & _sliderControl.ClientID & "_ch = new Array(); </script>")
		End Sub

		''' <summary>
		''' Always False for this renderer.
		''' </summary>
		Public Overrides ReadOnly Property IsDesignMode() As Boolean
			Get
				Return False
			End Get
		End Property
	End Class
End Namespace
