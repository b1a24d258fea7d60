Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
	''' <summary>
	''' Represents a template container to mark the content in a template
	''' for the dialog.
	''' </summary>
    <ToolboxItem(False)> _
	Public Class DialogTemplateContainer
		Inherits Control
		Implements INamingContainer
		''' <summary>
		''' This is set only by the constructor. As a naming container, this control also scopes the
		''' IDs of the template's child controls.
		''' </summary>
		Private parent As Dialog

		''' <summary>
		''' Initializes a template container.
		''' </summary>
		''' <param name="parent">The parent dialog.</param>
		Public Sub New(ByVal parent As Dialog)
			Me.parent = parent
		End Sub
	End Class ' DialogTemplateContainer


	''' <summary>
	''' Represents the content in a template for the dialog.
	''' </summary>
    <ToolboxItem(False)> _
	Public Class DialogContent
		Inherits Control
	End Class ' DialogContent

End Namespace
