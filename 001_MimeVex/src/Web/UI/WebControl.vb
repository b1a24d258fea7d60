Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' The base class of the library's web controls.
    ''' </summary>
    Public Class WebControl
        Inherits System.Web.UI.WebControls.WebControl

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal tag As HtmlTextWriterTag)
            MyBase.New(tag)
        End Sub
    End Class
End Namespace
