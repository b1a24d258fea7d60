' Renders a button whose client-side click shows a BusyBox. While attributes are rendered, it
' finds the control whose ID is stored in BusyBoxToShow among the page's controls and writes that
' control's show call as the onclick attribute. When an HTTP context exists, an empty
' BusyBoxToShow makes rendering throw.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Drawing


Namespace Web.UI.BusyBox
<ToolboxData("<{0}:BusyBoxButton runat=server Text=""Button""></{0}:BusyBoxButton>"), _
  ToolboxBitmap(GetType(WebControl), "Ico.BusyBoxButton.bmp")> _
Public Class BusyBoxButton
	Inherits Button
	Protected Overrides Sub AddAttributesToRender(ByVal writer As System.Web.UI.HtmlTextWriter)
		MyBase.AddAttributesToRender(writer)

		If Context IsNot Nothing Then
			If BusyBoxToShow.Length = 0 Then
				Throw New BusyBoxDotNetSettingsException("The property BusyBoxToShow of the control '" + ID + "' cannot be empty.")
			End If

			Dim c As Control = ControlUtilities.ControlMethods.FindControl(busyBoxToShowValue, Page.Controls)

			' If no control is found, onclick is left unset; if the found control is not a
			' BusyBox, the DirectCast throws.
			If c IsNot Nothing Then
				writer.AddAttribute(HtmlTextWriterAttribute.Onclick, DirectCast(c, BusyBox).ShowFunctionCall)
			End If
		End If
	End Sub

	Private busyBoxToShowValue As String
	<TypeConverter(GetType(ControlUtilities.BusyBoxControlConverter))> _
	Public Property BusyBoxToShow() As String
		Get
			If busyBoxToShowValue IsNot Nothing Then
				Return busyBoxToShowValue
			End If
			Return String.Empty
		End Get
		Set(ByVal value As String)
			busyBoxToShowValue = value
		End Set
	End Property
End Class
End Namespace
