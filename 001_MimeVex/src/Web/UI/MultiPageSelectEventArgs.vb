' Event data for a multi-page selection change, carrying in PreviousIndex the index that was
' selected before the change.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    <ToolboxItem(False)> _
    Public Class MultiPageSelectEventArgs
        Inherits EventArgs
        Public PreviousIndex As Integer
    End Class


End Namespace
