' Carries a command string and the tab it concerns as public, writable fields.
Imports System
Imports System.Web.UI
Imports System.ComponentModel

Namespace Web.UI

    <ToolboxItem(False)> _
    Public Class TabStripTabEventArgs
        Inherits EventArgs

        Public Command As String
        Public Tab As TabStripTab
    End Class

End Namespace
