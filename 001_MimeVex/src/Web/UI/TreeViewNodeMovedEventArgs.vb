' Extends the tree node event arguments with the node's earlier parent, index and tree view.
Namespace Web.UI
<System.ComponentModel.ToolboxItem(False)> _
Public Class TreeViewNodeMovedEventArgs
    Inherits TreeViewNodeEventArgs
 
    Public OldParent As TreeViewNode
    Public OldIndex As Integer
    Public OldTreeView As TreeView

End Class
End Namespace
