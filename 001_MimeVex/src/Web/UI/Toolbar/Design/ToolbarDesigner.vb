' Renders a Toolbar on the design surface. With no items it shows a placeholder prompting the user
' to add some; otherwise it defers to the standard control rendering. When rendering fails, the
' designer shows HTML containing the exception message after a line break.
Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web
Imports System.Web.UI.Design
Imports System.Web.UI.Design.WebControls

Namespace Web.UI.Toolbar.Design
''' <summary>
''' Summary description for ToolbarDesigner.
''' </summary>
Public Class ToolbarDesigner
    Inherits ControlDesigner

    Public Sub New()
    End Sub

    Public Overrides Function GetDesignTimeHtml() As String
        Dim ctl As Toolbar = TryCast(Component, Toolbar)

        If ctl.Items.Count = 0 Then
            Return CreatePlaceHolderDesignTimeHtml("Add Toolbar Items...")
        Else
            Return MyBase.GetDesignTimeHtml()
        End If
    End Function

    Protected Overrides Function GetErrorDesignTimeHtml( _
        ByVal e As Exception) As String

        Dim errMessage As String = "Error while creating design time HTML:<br/>{0}"
        Return String.Format(errMessage, e.Message)
    End Function

End Class
End Namespace
