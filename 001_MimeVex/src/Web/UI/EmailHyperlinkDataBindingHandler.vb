' Gives EmailHyperlink controls design-time data binding by filling in fixed placeholder text and
' a placeholder address, so a bound control still shows something in the designer.
Imports System.Web.UI, _
    System.Web.UI.Design, _
    System.IO, _
    System.Web, _
    System.Configuration
Namespace Web.UI
    Public Class EmailHyperlinkDataBindingHandler
        Inherits DataBindingHandler

        Public Overrides Sub DataBindControl(ByVal designerHost As System.ComponentModel.Design.IDesignerHost, ByVal control As System.Web.UI.Control)
            Dim emailHyperlink As EmailHyperlink = TryCast(control, EmailHyperlink)
            ' Controls of any other type are left as they are.
            If emailHyperlink IsNot Nothing Then
                emailHyperlink.Text = "Databound"
                emailHyperlink.Email = "Databound@Databound.com"
            End If
        End Sub
    End Class

End Namespace
