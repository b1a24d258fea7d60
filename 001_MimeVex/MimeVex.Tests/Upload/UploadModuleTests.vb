Imports System.Text
Imports System.Xml
Imports MimeVex.Common
Imports MimeVex.Common.Configuration
Imports MimeVex.Common.Providers

Namespace Upload

    ''' <summary>Posted files stored through the configured provider by Common.UploadModule (site: location ~/stored).</summary>
    Public Class UploadModuleTests
        Implements IClassFixture(Of UploadSiteFixture)

        ''' <summary>
        ''' xUnit hands one fixture instance to every test in this class, so the site, its session
        ''' cookie and its stored folder carry over from one test to the next.
        ''' </summary>
        Private ReadOnly _site As UploadSite

        Public Sub New(fixture As UploadSiteFixture)
            _site = fixture.Site
        End Sub

        ''' <summary>
        ''' Sends a multipart POST with one text field "note"="x" and the file under the field name
        ''' "doc" as application/octet-stream, then returns the page text; StorePage echoes "doc"
        ''' back as the third column of each line.
        ''' </summary>
        Private Function Post(page As String, query As String, name As String, data As Byte()) As String
            Return _site.Request(page, query, New String() {"note", "x"}, "doc", name, "application/octet-stream", data).Text
        End Function

        <Fact>
        Public Sub PostedFileIsStoredAndTheResultReachesThePage()
            ' A fresh GUID file name stops this test from meeting a file left in the shared stored
            ' folder by another test or an earlier run.
            Dim name As String = Guid.NewGuid().ToString("n") & ".txt"
            ' The expected line follows StorePage's format state|client name|field|error message,
            ' so a stored file shows an empty error and then the line feed.
            Assert.Equal("Complete|" & name & "|doc|" & vbLf, Post("Store.aspx", "", name, Encoding.ASCII.GetBytes("hello")))
            ' The bytes land under the stored folder with the client file name unchanged.
            Assert.Equal("hello", File.ReadAllText(Path.Combine(_site.Root, "stored", name)))

            ' existingAction="Exception": the second file fails, the first stays
            Assert.Equal("Error|" & name & "|doc|File already exists." & vbLf, Post("Store.aspx", "", name, Encoding.ASCII.GetBytes("other")))
            ' The first content is still there after the refused second post, so the existing-file
            ' check ran before anything was written.
            Assert.Equal("hello", File.ReadAllText(Path.Combine(_site.Root, "stored", name)))
        End Sub

        <Fact>
        Public Sub BodyOverMaxRequestLengthIsReported()
            ' A VB array bound is its upper index, so New Byte(100 * 1024) {} holds 102401 bytes;
            ' only the state prefix of the line is checked.
            Assert.StartsWith("ErrorMaxRequestLengthExceeded|", Post("Store.aspx", "", "big.bin", New Byte(100 * 1024) {}))
        End Sub

        <Fact>
        Public Sub DialogPostsAreLeftToTheDialog()
            ' Without a cookie, Button.aspx starts a new session, and Request keeps that session's
            ' cookie for the dialog post that follows.
            _site.Cookie = Nothing
            ' The button page is requested first, with uploads allowed for any file type, so the
            ' dialog post below runs in the session that request used.
            _site.Request("Button.aspx", "AllowUpload=True&FileTypes=*.*")
            Dim name As String = Guid.NewGuid().ToString("n") & ".txt"
            ' A one-byte file (65) is posted to the dialog under the field "UploadFile", together
            ' with an empty "folder" field.
            _site.Request("UploadDialog.aspx", "Id=Picked&upload=true", New String() {"folder", ""}, "UploadFile", name, "text/plain", New Byte() {65})
            ' The file must reach the button's upload directory ~/files/ and not the module's
            ' stored location, which shows the module left this post to the dialog.
            Assert.True(File.Exists(Path.Combine(_site.Files, name)))
            Assert.False(File.Exists(Path.Combine(_site.Root, "stored", name)))
        End Sub
    End Class

    ''' <summary>Names every file "custom/fixed.bin" (a sub-folder below the location).</summary>
    Public Class FixedNameGenerator
        Implements ICustomFileNameGenerator

        ''' <summary>
        ''' Returns a relative path that includes a sub-folder, so the stored file ends up at
        ''' location/custom/fixed.bin, as ClientGuidAndCustomNames checks.
        ''' </summary>
        Public Function GenerateFileName(file As UploadedFile) As String Implements ICustomFileNameGenerator.GenerateFileName
            Return Path.Combine("custom", "fixed.bin")
        End Function
    End Class

    ''' <summary>FileUploadLocationProvider's naming and existing-file rules, and the location's call order.</summary>
    Public Class FileUploadLocationProviderTests
        Implements IDisposable

        ''' <summary>
        ''' xUnit builds a new instance for each test, so each test gets its own empty temp folder.
        ''' </summary>
        Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "mvprov-" & Guid.NewGuid().ToString("n"))

        Public Sub New()
            Directory.CreateDirectory(_dir)
        End Sub

        ''' <summary>
        ''' Deletes the folder recursively, including sub-folders such as "custom", after each test.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(_dir, True)
        End Sub

        ''' <summary>
        ''' Builds the provider from configuration: the attribute text is spliced into an
        ''' uploadLocationProvider element whose location is the temp folder, and that element is
        ''' parsed by UploadLocationProviderHandler.
        ''' </summary>
        Private Function Provider(attributes As String) As FileUploadLocationProvider
            Dim doc As New XmlDocument()
            doc.LoadXml("<uploadLocationProvider location=""" & _dir & """ " & attributes & " />")
            Dim config = CType(New UploadLocationProviderHandler().Create(Nothing, Nothing, doc.DocumentElement), UploadLocationProviderConfiguration)
            Return New FileUploadLocationProvider(config)
        End Function

        ''' <summary>
        ''' Keeps the order the location requires (open the output stream, write one byte, release
        ''' it) and returns the final path the provider chose.
        ''' </summary>
        Private Shared Function Store(provider As FileUploadLocationProvider, clientName As String) As String
            Dim location = CType(provider.GetLocation(New UploadedFile("f", clientName)), FileUploadLocation)
            location.GetOutputStream().WriteByte(65)
            location.ReleaseOutputStream()
            Return location.Path
        End Function

        <Fact>
        Public Sub ClientGuidAndCustomNames()
            ' Default naming keeps only the file name from a client path; the backslashes become
            ' the platform separator so the folder part is recognised on any OS.
            Assert.Equal(Path.Combine(_dir, "a.txt"), Store(Provider(""), "C:\docs\a.txt".Replace("\", Path.DirectorySeparatorChar)))
            ' The "guid" method gives exactly 32 lowercase hex digits, with no extension kept from
            ' "a.txt".
            Assert.Matches("^[0-9a-f]{32}$", Path.GetFileName(Store(Provider("fileNameMethod=""guid"""), "a.txt")))
            ' The custom generator is named by its assembly-qualified type name in the
            ' customFileNameHandler attribute.
            Dim custom As String = Store(Provider("fileNameMethod=""Custom"" customFileNameHandler=""" & GetType(FixedNameGenerator).AssemblyQualifiedName & """"), "a.txt")
            Assert.Equal(Path.Combine(_dir, "custom", "fixed.bin"), custom)
            Assert.True(File.Exists(custom))
        End Sub

        <Fact>
        Public Sub ExistingNamesAreRenamedOverwrittenOrRefused()
            ' Two existing files are set up, one with a double extension and one with none, so the
            ' test shows where the rename counter goes.
            File.WriteAllText(Path.Combine(_dir, "a.tar.gz"), "old")
            File.WriteAllText(Path.Combine(_dir, "readme"), "old")
            Dim rename = Provider("existingAction=""Rename""")
            ' Rename puts the counter before the first dot, so "a.tar.gz" becomes "a[1].tar.gz";
            ' Store leaves that file on disk, so the next upload gets "a[2].tar.gz".
            Assert.Equal(Path.Combine(_dir, "a[1].tar.gz"), Store(rename, "a.tar.gz"))
            Assert.Equal(Path.Combine(_dir, "a[2].tar.gz"), Store(rename, "a.tar.gz"))
            ' A name with no dot gets the counter at its end: "readme" becomes "readme[1]".
            Assert.Equal(Path.Combine(_dir, "readme[1]"), Store(rename, "readme"))

            ' With Overwrite, the existing file is already gone once GetLocation returns, before
            ' any stream has been opened.
            Provider("existingAction=""Overwrite""").GetLocation(New UploadedFile("f", "readme"))
            Assert.False(File.Exists(Path.Combine(_dir, "readme")))

            ' An empty attribute string uses the default action, which refuses an existing name
            ' with an IOException.
            Dim ex = Assert.Throws(Of IOException)(Function() Provider("").GetLocation(New UploadedFile("f", "a.tar.gz")))
            Assert.Equal("File already exists.", ex.Message)
        End Sub

        <Fact>
        Public Sub LocationKeepsItsCallOrderAndCancelRemovesTheFile()
            Dim location As IUploadLocation = Provider("").GetLocation(New UploadedFile("f", "b.txt"))
            ' Releasing before the output stream has been opened is out of order.
            Assert.Throws(Of InvalidOperationException)(Sub() location.ReleaseOutputStream())
            location.GetOutputStream().WriteByte(66)
            ' Opening a second output stream, or reading while the output is still open, both
            ' throw.
            Assert.Throws(Of InvalidOperationException)(Function() location.GetOutputStream())
            Assert.Throws(Of InvalidOperationException)(Function() location.GetInputStream())
            location.ReleaseOutputStream()
            ' After release, the byte that was written (66) reads back.
            Using input As Stream = location.GetInputStream()
                Assert.Equal(66, input.ReadByte())
            End Using
            ' Cancelling after the upload deletes the stored file.
            location.CancelUpload()
            Assert.False(File.Exists(Path.Combine(_dir, "b.txt")))
        End Sub
    End Class
End Namespace
