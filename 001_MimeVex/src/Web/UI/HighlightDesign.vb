' Renders the Highlight control at design time: the designer wraps a fixed "Syntax Highlighter"
' title table in a bordered paragraph sized to the control's Width and Height, with placeholders
' for the empty and error states. Also defines an event-args type that carries one Control
' reference.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.HtmlControls

Namespace Web.UI
Public Class HighlightDesign
	Inherits ControlDesigner

	Public Overrides Function GetDesignTimeHtml() As String
		' This cast throws if the designer is attached to a component other than a Highlight.
		Dim hl As Highlight = CType(Me.Component, Highlight)
		Dim HTML As String = "<table style='background-color: buttonface'>"
		HTML &= "<tr><td><FONT face=Arial><STRONG><FONT size=4>Syntax Highlighter</FONT></STRONG></FONT></td></tr>"
		HTML &= "</table>"
		HTML &= "<table>"
		HTML &= "<tr><td></td></tr>"
		HTML &= "</table>"
        ' The Width and Height strings go straight into the inline style, so the preview box takes
        ' the control's set size.
        Return "<p style='border: 2px inset;width:" & hl.Width.ToString & ";height:" & hl.Height.ToString & "'>" & HTML & "</p>"
	End Function

	Protected Overrides Function GetEmptyDesignTimeHtml() As String
		Return Me.CreatePlaceHolderDesignTimeHtml("Empty")
	End Function

	Protected Overrides Function GetErrorDesignTimeHtml(ByVal e As Exception) As String
		' Shows the exception's message in the placeholder.
		Return Me.CreatePlaceHolderDesignTimeHtml("Error: " & e.Message)
	End Function

    ''' <summary>
    ''' Returning True lets the design surface resize the control.
    ''' </summary>
    Public Overrides ReadOnly Property AllowResize() As Boolean
        Get
            Return True
        End Get
    End Property

	Public Sub New()
	End Sub
End Class

	
	Public Class DynamicControlEventArgs
		Inherits EventArgs

		Private _dynamicControl As Control

		Public ReadOnly Property DynamicControl() As Control
			Get
				Return _dynamicControl
			End Get
		End Property

		''' <summary>
		''' The reference is stored only here, so it cannot change after construction.
		''' </summary>
		Public Sub New(ByVal dynamicControl As Control)
			_dynamicControl = dynamicControl
		End Sub
	End Class

End Namespace
