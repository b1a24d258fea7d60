' Event argument classes carry a snap to handlers: the callback variant adds its minimized and
' collapsed state and dock placement, and the dock variant adds a dock name and index.
Imports System.ComponentModel

Namespace Web.UI
#Region "SnapCallbackEventArgs"
<ToolboxItem(False)> _
Public Class SnapCallbackEventArgs
	Inherits EventArgs

    Public SnapObject As MimeVex.Web.UI.Snap
    Public IsMinimized As Boolean
	Public IsCollapsed As Boolean
	Public DockElement As String
	Public DockIndex As Integer

End Class
#End Region

#Region "SnapEventArgs"
<ToolboxItem(False)> _
Public Class SnapEventArgs
	Inherits EventArgs

	Public SnapObject As MimeVex.Web.UI.Snap

End Class

<ToolboxItem(False)> _
Public Class SnapDockEventArgs
	Inherits SnapEventArgs

	Public Dock As String
	Public DockIndex As Integer

End Class
#End Region

End Namespace
