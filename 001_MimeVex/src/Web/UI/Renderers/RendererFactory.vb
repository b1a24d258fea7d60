' Picks a slider renderer from the current request's browser capabilities and user agent, so it
' needs an active HttpContext. Browsers fall into four groups: IE, the Mozilla family, Konqueror
' or Safari, and an unsupported fallback. Within each supported group, the slider's Orientation
' selects the horizontal or vertical renderer.
Imports System.Web

Namespace Web.UI.Renderers

	''' <summary>
	''' Renderer instance generator
	''' </summary>
	Friend Class RendererFactory
		Private Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Generate a new Renderer instance according to client's browser
		''' </summary>
		''' <returns>a RichSliderRenderer instance</returns>
		Friend Shared Function Create(ByVal sliderControl As RichSlider) As RichSliderRenderer
			Dim request As HttpRequest = HttpContext.Current.Request
			Dim browserCap As HttpBrowserCapabilities = request.Browser
			' A missing user agent becomes an empty string and is lowercased for the substring
			' tests below.
			Dim userAgent As String = If(request.UserAgent, String.Empty).ToLower()

			' The IE branch is checked first, so IE 5 or later never reaches the user-agent tests.
			If browserCap.Browser = "IE" AndAlso browserCap.MajorVersion >= 5 Then
				If sliderControl.Orientation = SliderOientation.Horizontal Then
					Return New IeHorizontalRenderer(sliderControl)
				End If
				Return New IeVerticalRenderer(sliderControl)

			ElseIf (browserCap.Browser = "Netscape" AndAlso (browserCap.MajorVersion >= 5 AndAlso userAgent.IndexOf("konqueror") = -1)) OrElse (((browserCap.Browser.ToLower())) = "opera" AndAlso browserCap.MajorVersion >= 7) OrElse (browserCap.Browser = "Mozilla" AndAlso browserCap.MajorVersion >= 1) Then
				If sliderControl.Orientation = SliderOientation.Horizontal Then
					Return New MozillaHorizontalRenderer(sliderControl)
				End If
				Return New MozillaVerticalRenderer(sliderControl)

			ElseIf userAgent.IndexOf("konqueror") = -1 AndAlso userAgent.IndexOf("safari") = -1 Then
				Return New NotSupportRenderer(sliderControl)

			Else
				If sliderControl.Orientation = SliderOientation.Horizontal Then
					Return New KonquerorHorizontalRenderer(sliderControl)
				End If
				Return New KonquerorVerticalRenderer(sliderControl)
			End If
		End Function
	End Class

End Namespace
