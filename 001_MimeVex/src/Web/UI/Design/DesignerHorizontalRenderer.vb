' Draws a static, script-free horizontal slider for design-time display. It reuses the base
' horizontal renderer, passing False as the second constructor argument. Client script
' registration and the start and end images are overridden to do nothing, so the slider is just
' one fixed HTML table. IsDesignMode always returns True.
Imports System.Web.UI
Imports MimeVex.Web.UI

Namespace Web.UI.Design
	''' <summary>
	''' Renders a static horizontal slider for the designer
	''' </summary>
	Friend Class DesignerHorizontalRenderer
		Inherits MimeVex.Web.UI.Renderers.HorizontalRenderer

		Public Sub New(ByVal sliderControl As RichSlider)
			MyBase.New(sliderControl, False)

		End Sub

		''' <summary>
		''' We do not need to register any client scripts. This method will prevent the base
		''' class from registering any scripts that we don't wish to use in the DesignerMode
		''' </summary>
		Friend Overrides Sub RegisterClientScripts()
		End Sub


		Protected Overrides Sub RenderEndImage(ByVal writer As System.Web.UI.HtmlTextWriter)
			'do nothing :)
		End Sub

		Protected Overrides Sub RenderStartImage(ByVal writer As System.Web.UI.HtmlTextWriter)
			'do nothing
		End Sub

		Protected Overrides Sub RenderTrack(ByVal writer As System.Web.UI.HtmlTextWriter)

			' The table is laid out without images. A gray 10px square in the middle column spans
			' three rows and stands for the thumb. The one-pixel gray row beside it, with silver
			' and gainsboro borders, draws the track line on each side. Spacer rows with a height
			' of 100% above and below keep the track centered vertically in the available height.
			writer.Write("<table cellspacing='0' cellpadding='0' border='0' width='100%' height='100%'>" & vbLf & _
				vbTab & "<tr height='100%'><td colspan='3'><br></td></tr>" & vbLf & _
				vbTab & "<tr>" & vbLf & _
				vbTab & vbTab & "<td width='50%'><div style='height:11px;font:1px verdana'></div></td>" & vbLf & _
				vbTab & vbTab & "<td rowspan='3' width='10' style='border:solid 1px gainsboro; border-bottom:solid 1px silver;border-left:solid 1px silver;' bgcolor='gray'><div style='width:10px;height:10px;font:5px verdana'></div></td>" & vbLf & _
				vbTab & vbTab & "<td width='50%'><div style='height:11px;font:1px verdana'></div></td>" & vbLf & _
				vbTab & "</tr>" & vbLf & _
				vbTab & "<tr height='1'>" & vbLf & _
				vbTab & vbTab & "<td width='50%' style='border-left:solid 1px silver;border-top:solid 1px silver;border-bottom:solid 1px gainsboro' bgcolor='gray'><div style='height:1px;width:100%;font:1px verdana'></div></td>" & vbLf & _
				vbTab & vbTab & "<td width='50%' style='border-top:solid 1px silver; border-bottom:solid 1px gainsboro;border-right:solid 1px gainsboro;'  bgcolor='gray'><div style='height:1px;width:100%;font:1px verdana'></div></td>" & vbLf & _
				vbTab & "</tr>" & vbTab & vbTab & vbLf & _
				vbTab & "<tr >" & vbLf & _
				vbTab & vbTab & "<td width='50%'><div style='height:11px;font:1px verdana'></div></td>" & vbLf & _
				vbTab & vbTab & "<td width='50%'><div style='height:11px;font:1px verdana'></div></td>" & vbLf & _
				vbTab & "</tr>" & vbLf & _
				vbTab & "<tr height='100%'><td colspan='3'><br></td></tr>" & vbLf & _
				"</table>")
		End Sub

		Public Overrides ReadOnly Property IsDesignMode() As Boolean
			Get
				Return True
			End Get
		End Property


	End Class
End Namespace
