Imports System.Web.UI.Design
Imports System.ComponentModel
Imports System.Drawing.Design


Namespace Web.UI
    Public Class UploadDialogButtonDesigner
        Inherits System.Web.UI.Design.ControlDesigner

        Public Overrides Function GetDesignTimeHtml() As String
            Dim text As String = CType(Me.Component, UploadDialogButton).Text
            Dim value As String = CType(Me.Component, UploadDialogButton).Value
            Dim cssClass As String = CType(Me.Component, UploadDialogButton).CssClass
            ' A Nothing Text is not equal to String.Empty, so it takes the link branch and renders
            ' an empty link; only an empty Text gives the button.
            If Not String.Empty.Equals(text) Then
                Return "<a href=""javascript://""" & If(cssClass IsNot Nothing, " class=""" & cssClass & """", "") & " >" & text & "</a>"
            Else
                Return "<input type=""button"" value=""" & value & """" & If(cssClass IsNot Nothing, " class=""" & cssClass & """", "") & " />"
            End If
        End Function

        Public Sub New()
            MyBase.New
        End Sub
    End Class
End Namespace
