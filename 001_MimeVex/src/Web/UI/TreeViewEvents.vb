Imports System.ComponentModel
Imports MimeVex.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' Provides data for WebTreeView node events.
    ''' </summary>
    ''' <remarks>
    ''' This class provides <see cref="TreeView.NodeClick"/>, <see cref="TreeView.NodeDataBound"/> events data.
    ''' </remarks>
    <ToolboxItem(False)> Public Class TreeViewNodeEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The command.
        ''' </summary>
        Public Command As String

        ''' <summary>
        ''' The node.
        ''' </summary>
        Public Node As TreeViewNode

        ''' <summary>
        ''' The fields are public and start as Nothing. Whoever raises the event sets Command and
        ''' Node after construction.
        ''' </summary>
        Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Provides data for the <see cref="TreeView.NodeDataBound"/> event.
    ''' </summary>
    <ToolboxItem(False)> Public Class TreeViewNodeDataBoundEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The node.
        ''' </summary>
        Public Node As TreeViewNode

        ''' <summary>
        ''' The data item.
        ''' </summary>
        Public DataItem As Object

        ''' <summary>
        ''' Node and DataItem stay Nothing until the event raiser assigns them.
        ''' </summary>
        Sub New()
        End Sub
    End Class
End Namespace
