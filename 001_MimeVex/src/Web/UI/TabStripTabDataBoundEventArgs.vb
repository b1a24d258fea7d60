' Carries the tab being data-bound and its source data item as public, writable fields.
Imports System
Imports System.Web.UI
Imports System.ComponentModel

Namespace Web.UI

    <ToolboxItem(False)> _
    Public Class TabStripTabDataBoundEventArgs
        Inherits EventArgs

        Public Tab As TabStripTab
        Public DataItem As Object
    End Class

End Namespace
