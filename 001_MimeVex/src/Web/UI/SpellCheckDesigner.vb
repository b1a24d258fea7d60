' Supplies the design-time view for the SpellCheck control; the design surface always shows a
' placeholder telling the user to use HTML view.
Imports System.Web.UI.Design

Namespace Web.UI
Friend Class SpellCheckDesigner
    Inherits System.Web.UI.Design.ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String
        Return GetEmptyDesignTimeHtml()
    End Function

    Protected Overrides Function GetEmptyDesignTimeHtml() As String
        Return CreatePlaceHolderDesignTimeHtml("To configure and style this SpellCheck, please use the HTML view.")
    End Function

End Class
End Namespace
