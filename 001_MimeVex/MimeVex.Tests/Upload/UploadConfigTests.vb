Namespace Upload

    ''' <summary>The upload dialog with its settings in web.config's appSettings (the WebMisc test site).</summary>
    <Collection("site")> Public Class UploadConfigTests
        Private ReadOnly _site As WebMisc.SiteFixture

        Public Sub New(ByVal site As WebMisc.SiteFixture)
            _site = site
        End Sub

        <Fact> Public Sub TheFileTypesFromWebConfigAreAskedFor()
            Dim page As String = _site.Plain.Get("UploadDialog.aspx", "mode=browse&upload=true", WebMisc.WebHost.Chrome).Text
            Assert.Contains("<b>.txt</b> or <b>.pdf</b>", page)
        End Sub
    End Class
End Namespace
