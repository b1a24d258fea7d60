' Designer for MessageBox that renders a static HTML preview instead of the live control. The
' preview is a nested table built from the resolved theme's CSS class names and from each theme
' button's own design-time HTML. It shows a title bar with the default caption and close button,
' an icon with sample message text, an input box, and the button bar. Theme lookup falls back
' through simpler sources, so a theme is still in place when the configuration file cannot be
' loaded.
Imports System.Web.UI
Namespace Web.UI
	Public Class MessageBoxDesigner
		Inherits System.Web.UI.Design.ControlDesigner

		''' <summary>
		''' Casts the designed component on every access, so a component that is not a MessageBox
		''' throws here.
		''' </summary>
		Private ReadOnly Property mb() As MessageBox
			Get
				Return CType(Me.Component, MimeVex.Web.UI.MessageBox)
			End Get
		End Property

		Public Overrides Function GetDesignTimeHtml() As String
			Return Display()
		End Function

		Protected Overrides Function GetEmptyDesignTimeHtml() As String
			Return MyBase.CreatePlaceHolderDesignTimeHtml
		End Function

		Protected Overrides Function GetErrorDesignTimeHtml(ByVal e As System.Exception) As String
			' The exception message is embedded in the placeholder shown in place of the preview.
			Return MyBase.CreatePlaceHolderDesignTimeHtml("An error has occured: " & e.Message)
		End Function

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			'the control is about to be disposed
			MyBase.Dispose(disposing)
		End Sub
		Private Function Display() As String
			' With InteractiveDesigner turned off, the designer shows the base class's empty
			' placeholder instead of the preview.
			If Not mb.InteractiveDesigner Then
				Return MyBase.GetEmptyDesignTimeHtml()
			End If

			Dim sb As New System.Text.StringBuilder
			Dim hw As System.Web.UI.HtmlTextWriter = New System.Web.UI.HtmlTextWriter(New System.IO.StringWriter(sb))
			' There are three attempts: first the configuration path as given, then the same path
			' resolved through ResolveRelativePath, then a built-in theme created under the name
			' Design. Any exception moves on to the next step. The chosen theme is stored on the
			' component itself.
			Try
				mb.Theme = mb.GetTheme(mb.ThemeName, mb.ThemeConfigurationFile)
			Catch
				Try
					mb.Theme = mb.GetTheme(mb.ThemeName, ResolveRelativePath(mb.ThemeConfigurationFile))
				Catch
					mb.Theme = mb.CreateTheme("Design")
				End Try
			End Try

			Dim dtHTML As String = ""
			' Width and Height contribute only their numeric Value with px appended, so a Width of
			' 300 yields WIDTH="300px".
			dtHTML &= vbTab & vbTab & "<TABLE class=""" & mb.Theme.BodyClass & """ border=""0"" cellpadding=""0"" cellspacing=""0"" WIDTH=""" & mb.Width.Value.ToString & "px"" HEIGHT=""" & mb.Height.Value.ToString & "px"" ID=""Table1"">"
			'title bar
			dtHTML &= vbTab & vbTab & vbTab & "<TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "<TD width=""100%"" valign=""middle"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & "<TABLE class=""" & mb.Theme.TitleClass & """ width=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0""	ID=""Table2"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TD id=""_titleBarCell"" width=""100%"" valign=""middle"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & mb.DefaultCaption
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TD id=""_closeButtonCell"" valign=""middle"">" & mb.Theme.ButtonClose.GetDesignTimeHTML & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & "</TABLE>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & "</TR>"
			'content
			dtHTML &= vbTab & vbTab & vbTab & "<TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "<TD height=""100%"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & "<TABLE width=""100%"" height=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"" ID=""Table3"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TR>"
			' The icon URL goes through the same resolution as the theme file.
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TD id=""_iconCell"" height=""100%"" valign=""top""><IMG src=""" & ResolveRelativePath(mb.DefaultIcon) & """ ></TD>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TD id=""_messageCell"" class=""" & mb.Theme.MessageClass & """ valign=""top""	width=""100%"">"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Your text will be displayed in this area."
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & vbTab & "</TABLE>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & "</TR>"
			'input
			dtHTML &= vbTab & vbTab & vbTab & "<TR>"
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "<TD id=""_inputBarCell"" class=""" & mb.Theme.InputBoxAreaClass & """ align=""center""	valign=""middle""><INPUT type=""text"" class=""" & mb.Theme.InputBoxClass & """ value=""input box""></TD>"
			dtHTML &= vbTab & vbTab & vbTab & "</TR>"
			'button bar
			dtHTML &= vbTab & vbTab & vbTab & "<TR>"
			' Each of the four buttons emits its own design-time HTML, concatenated in Button1 to
			' Button4 order.
			dtHTML &= vbTab & vbTab & vbTab & vbTab & "<TD id=""_buttonsBarCell"" class=""" & mb.Theme.ButtonsAreaClass & """ align=""center"" valign=""middle"">" & mb.Theme.Button1.GetDesignTimeHTML & mb.Theme.Button2.GetDesignTimeHTML & mb.Theme.Button3.GetDesignTimeHTML & mb.Theme.Button4.GetDesignTimeHTML & "</TD>"
			dtHTML &= vbTab & vbTab & vbTab & "</TR>"
			'End table
			dtHTML &= vbTab & vbTab & "</TABLE>"

			'Create html for the control
			hw.Write(dtHTML)
			' Text written through hw lands in sb by way of the StringWriter, and it is read
			' before the writer is closed.
			Dim result As String = sb.ToString()
			hw.Close()
			Return result
		End Function
		''' <summary>
		''' Shared helper that delegates URL resolution to DesignerSupport.ResolveURL; it is used
		''' for both the theme file and the icon path.
		''' </summary>
		Friend Shared Function ResolveRelativePath(ByVal Path As String) As String
			Return MimeVex.Web.UI.DesignerSupport.DesignerSupport.ResolveURL(Path)

		End Function
	End Class
End Namespace
