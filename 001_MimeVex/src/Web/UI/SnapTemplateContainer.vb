' A naming container for a snap's template keeps the owning snap given at construction, alongside
' a bare content control.
Imports System.Web
Imports System.Web.UI

Namespace Web.UI
	<System.ComponentModel.ToolboxItem(False)> Public Class SnapTemplateContainer
		Inherits Control
		Implements INamingContainer

		Dim parentSnap As Snap

		Public Sub New(ByVal parent As Snap)
			Me.parentSnap = parent
		End Sub

	End Class

	<System.ComponentModel.ToolboxItem(False)> _
		Public Class SnapContent
		Inherits Control
	End Class
End Namespace
