' Exception whose constructors report the error straight to the client: each one clears the
' response, writes the message and inner text as two HTML paragraphs, and ends the response.
' Response.End stops the request during construction, so code after New is normally not reached.
Imports System.Web.UI

Namespace Web.UI.RichHelpTipControl

    Public Class RichHelpTipException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal page As Page)
            MyBase.New()
            ShowError(message, page, "")
        End Sub

        Public Sub New(ByVal message As String, ByVal page As Page, ByVal e As Exception)
            MyBase.New()
            ' Only the inner exception's Message text is shown; the exception is not passed on as
            ' InnerException.
            ShowError(message, page, e.Message)
        End Sub

        Public Sub New(ByVal message As String, ByVal page As Page, ByVal innerMessage As String)
            MyBase.New()
            ShowError(message, page, innerMessage)
        End Sub

        Private Sub ShowError(ByVal message As String, ByVal page As Page, ByVal innerMessage As String)
            page.Response.Clear()
            page.Response.Write("<p>" & message & "</p><p>" & innerMessage & "</p>")
            page.Response.End()
        End Sub
    End Class

End Namespace
