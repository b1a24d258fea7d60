' Designer that shows a placeholder at design time instead of rendering the control, and that
' disallows resizing.
Namespace Web.UI
Public Class FirstFocusDesigner
    Inherits System.Web.UI.Design.ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String
        Return MyBase.CreatePlaceHolderDesignTimeHtml
    End Function

    Public Overrides ReadOnly Property AllowResize() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
