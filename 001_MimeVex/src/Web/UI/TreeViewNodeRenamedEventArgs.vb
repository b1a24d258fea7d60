' Extends the tree node event arguments with the node's earlier text.
Namespace Web.UI
<System.ComponentModel.ToolboxItem(False)> _
Public Class TreeViewNodeRenamedEventArgs
    Inherits TreeViewNodeEventArgs

    Public OldText As String

End Class
End Namespace
