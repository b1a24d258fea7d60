' Extends the tree node event arguments with a field holding the node copied from.
Namespace Web.UI
<System.ComponentModel.ToolboxItem(False)> _
Public Class TreeViewNodeCopiedEventArgs
    Inherits TreeViewNodeEventArgs

    Public CopiedFrom As TreeViewNode

End Class
End Namespace
