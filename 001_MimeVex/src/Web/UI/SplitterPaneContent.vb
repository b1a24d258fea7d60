' Holds a splitter pane's child content and renders only those children, with no surrounding tag
' or style from the web control base.
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web.UI.WebControls

Namespace Web.UI

<ToolboxItem(False), ParseChildren(False), PersistChildren(True)> _
Public Class SplitterPaneContent
    Inherits WebControl

    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        RenderContents(output)
    End Sub
End Class
End Namespace
