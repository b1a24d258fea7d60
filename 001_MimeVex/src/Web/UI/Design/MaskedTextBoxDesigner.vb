' Builds the designer preview for MaskedTextBox by copying its text, enabled state, view state,
' visibility and style onto a plain single-line TextBox and rendering that. The control's own
' rendering is never run at design time.
#Region "Using"

Imports System
Imports System.CodeDom
Imports System.ComponentModel
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.Design.WebControls
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI

#End Region
Namespace Web.UI.Design
Public Class MaskedTextBoxDesigner
    Inherits ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String


        Dim control As MaskedTextBox = CType(Component, MaskedTextBox)

        Dim stringWriter As New StringWriter()
        Dim hypertextWriter As New HtmlTextWriter(stringWriter)

        Dim WorkControl As New TextBox()
        WorkControl.Text = control.Text
        WorkControl.Enabled = control.Enabled
        WorkControl.EnableViewState = control.EnableViewState
        WorkControl.TextMode = TextBoxMode.SingleLine
        WorkControl.Visible = control.Visible
        ' MergeStyle copies only style values not already set on the target. WorkControl is new,
        ' so every style value set on the control carries over.
        WorkControl.MergeStyle(control.ControlStyle)
        WorkControl.RenderControl(hypertextWriter)
        Return stringWriter.ToString()

    End Function 'GetDesignTimeHtml


End Class
End Namespace
