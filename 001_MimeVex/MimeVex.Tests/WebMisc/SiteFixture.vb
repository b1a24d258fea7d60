Namespace WebMisc

    ''' <summary>The test site hosted twice: with App_Browsers/modern.browser and without it.</summary>
    Public Class SiteFixture
        Implements IDisposable
        ''' <summary>
        ''' Both hosts start when xUnit builds the fixture, once for the "site" collection. Dispose
        ''' unloads both once the collection's tests are done.
        ''' </summary>
        Public ReadOnly Modern As WebHost = WebHost.Start(True)
        Public ReadOnly Plain As WebHost = WebHost.Start(False)

        Public Sub Dispose() Implements IDisposable.Dispose
            HostedApp.Unload(Modern)
            HostedApp.Unload(Plain)
        End Sub
    End Class

    <CollectionDefinition("site")> Public Class SiteCollection
        Implements ICollectionFixture(Of SiteFixture)
    End Class
End Namespace
