Imports System.Drawing
Imports MimeVex.Common

Namespace Upload

    Public Class UploadSiteFixture
        Public ReadOnly Site As New UploadSite()
    End Class

    ''' <summary>The upload dialog (Web.UploadHandler at UploadDialog.aspx) opened by UploadDialogButton.</summary>
    Public Class UploadDialogTests
        Implements IClassFixture(Of UploadSiteFixture)

        Private ReadOnly _site As UploadSite

        Public Sub New(fixture As UploadSiteFixture)
            _site = fixture.Site
        End Sub

        Private Function Open(Optional settings As String = "AllowUpload=True") As String
            _site.Cookie = Nothing
            Dim page As SiteResponse = _site.Request("Button.aspx", settings)
            Assert.Contains("window.open('UploadDialog.aspx?Id=Picked", page.Text)
            Return page.Text
        End Function

        <Fact>
        Public Sub ButtonOpensDialogThatFillsTheTextBox()
            Open()
            Dim dialog As String = _site.Request("UploadDialog.aspx", "Id=Picked").Text
            Assert.Contains("opener.document.getElementById('Picked').value=", dialog)
            Assert.Contains("name=""theForm""", dialog)
        End Sub
    End Class
End Namespace
