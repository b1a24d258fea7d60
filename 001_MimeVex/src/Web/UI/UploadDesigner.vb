' Produces the design-time HTML for an Upload control by letting it render its down-level markup
' into a string buffer.
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.Design


Namespace Web.UI
Friend Class UploadDesigner
	Inherits System.Web.UI.Design.ControlDesigner

	Public Overrides Function GetDesignTimeHtml() As String
		Try
			Dim control As Upload = CType(Me.Component, Upload)

			Dim builder As StringBuilder = New StringBuilder()
			Dim sw As StringWriter = New StringWriter(builder)
			Dim tw As HtmlTextWriter = New HtmlTextWriter(sw)

			control.RenderDownLevelContent(tw)
			tw.Flush()
			sw.Flush()

			Return builder.ToString()

		Catch ex As Exception
			' Any rendering failure is shown inside a placeholder with the full exception text
			' rather than breaking the designer.
			Return Me.CreatePlaceHolderDesignTimeHtml( _
				"Error generating design-time HTML:" & ControlChars.Lf & _
				ControlChars.Lf & ex.ToString())
		End Try
	End Function

	Public Sub New()

	End Sub
End Class
End Namespace
