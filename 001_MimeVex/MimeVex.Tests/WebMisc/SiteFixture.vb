Namespace WebMisc

    ''' <summary>The test site hosted twice: with App_Browsers/modern.browser and without it.</summary>
    Public Class SiteFixture
        Public ReadOnly Modern As WebHost = WebHost.Start(True)
        Public ReadOnly Plain As WebHost = WebHost.Start(False)
    End Class

    <CollectionDefinition("site")> Public Class SiteCollection
        Implements ICollectionFixture(Of SiteFixture)
    End Class
End Namespace
