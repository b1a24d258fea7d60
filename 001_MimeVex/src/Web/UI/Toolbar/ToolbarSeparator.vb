' Separator toolbar item whose constructor and InitItemControls do nothing beyond ToolbarItem.
Namespace Web.UI.Toolbar
<System.ComponentModel.ToolboxItem(False)> _
Public Class ToolbarSeparator
    Inherits ToolbarItem

    Public Sub New()

    End Sub

    Protected Sub InitItemControls()

    End Sub
End Class

End Namespace
