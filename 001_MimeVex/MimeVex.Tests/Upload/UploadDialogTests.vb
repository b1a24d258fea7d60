Imports System.Drawing

Namespace Upload

    ''' <summary>
    ''' xUnit creates one fixture for the whole test class; Dispose unloads the hosted site first,
    ''' then deletes its root folder with all its contents.
    ''' </summary>
    Public Class UploadSiteFixture
        Implements IDisposable
        ''' <summary>
        ''' A single UploadSite serves every test in the class.
        ''' </summary>
        Public ReadOnly Site As New UploadSite()

        Public Sub Dispose() Implements IDisposable.Dispose
            Site.Unload()
            Directory.Delete(Site.Root, True)
        End Sub
    End Class

    ''' <summary>The upload dialog (Web.UploadHandler at UploadDialog.aspx) opened by UploadDialogButton.</summary>
    Public Class UploadDialogTests
        Implements IClassFixture(Of UploadSiteFixture)

        ''' <summary>
        ''' Each test instance gets a fresh folder, so tests that share the site do not see each
        ''' other's files.
        ''' </summary>
        Private ReadOnly _site As UploadSite
        Private ReadOnly _dir As String

        ''' <summary>
        ''' xUnit builds a new instance for each test, so this constructor runs once per test.
        ''' </summary>
        Public Sub New(fixture As UploadSiteFixture)
            _site = fixture.Site
            ' each test works in its own folder below the upload directory
            Dim name As String = "t" & Guid.NewGuid().ToString("n").Substring(0, 8)
            _dir = Path.Combine(_site.Files, name)
            Directory.CreateDirectory(_dir)
        End Sub

        ''' <summary>
        ''' The test folder as the dialog names it, relative to the upload root with slashes on both
        ''' sides, such as /t1a2b3c4d/.
        ''' </summary>
        Private ReadOnly Property Folder As String
            Get
                Return "/" & Path.GetFileName(_dir) & "/"
            End Get
        End Property

        ''' <summary>Renders the page with the button (settings as query string), which starts a session.</summary>
        Private Sub Open(Optional settings As String = "AllowUpload=True")
            ' Clearing the cookie drops any earlier session, so only this call's settings reach
            ' the dialog.
            _site.Cookie = Nothing
            Dim page As HostResponse = _site.Request("Button.aspx", settings)
            ' The rendered button opens the dialog for the control id Picked, which the later
            ' requests pass as Id.
            Assert.Contains("window.open('UploadDialog.aspx?Id=Picked", page.Text)
        End Sub

        Private Function Dialog(query As String) As String
            ' Every dialog request passes the same Id as Open, which selects the settings stored
            ' in the session.
            Return _site.Request("UploadDialog.aspx", "Id=Picked&" & query).Text
        End Function

        Private Function Upload(name As String, type As String, data As Byte()) As String
            ' Posts the file field UploadFile with the given name, content type and bytes, plus a
            ' folder field that points at this test's folder.
            Return _site.Request("UploadDialog.aspx", "Id=Picked&upload=true", New String() {"folder", Folder}, "UploadFile", name, type, data).Text
        End Function

        ''' <summary>
        ''' Writes an image of the given size in a fixed color and returns its full path; that color
        ''' is checked again after Cancel.
        ''' </summary>
        Private Function Put(name As String, width As Integer, height As Integer) As String
            File.WriteAllBytes(Path.Combine(_dir, name), UploadSite.MakeImage(width, height, Color.FromArgb(200, 40, 20)))
            Return Path.Combine(_dir, name)
        End Function

        ''' <summary>
        ''' Using disposes the Bitmap, so the file does not stay locked for later writes or deletes.
        ''' </summary>
        Private Shared Function SizeOf(file As String) As Size
            Using bmp As New Bitmap(file)
                Return bmp.Size
            End Using
        End Function

        <Fact>
        Public Sub ButtonOpensDialogThatFillsTheTextBox()
            ' The default settings only allow uploads.
            Open()
            Dim main As String = Dialog("")
            Assert.Contains("opener.document.getElementById('Picked').value=", main)
            ' The folder list offers this test's folder.
            Assert.Contains("<option value=""" & Folder & """>", main)
        End Sub

        <Fact>
        Public Sub AnUnknownLanguageCookieFallsBackToTheDefaultCulture()
            Open()
            ' zz-ZZ is no known culture, yet the dialog still renders.
            _site.Cookie &= "; language=zz-ZZ"
            Assert.Contains("opener.document.getElementById('Picked').value=", Dialog(""))
        End Sub

        <Fact>
        Public Sub ButtonAfterTheTextBoxBlocksTypingAndOpensTheDialogOnClick()
            _site.Cookie = Nothing
            Dim page As String = _site.Request("Button.aspx", "AllowUpload=True").Text
            ' The attributes block typing in the text box and open the dialog on click; the quotes
            ' are attribute-encoded as &#39;.
            Assert.Matches("<input [^>]*id=""Picked"" [^>]*onkeydown=""return false;"" onClick=""this.blur\(\);var host = window.open\(&#39;UploadDialog.aspx\?Id=Picked&#39;", page)
        End Sub

        <Fact>
        Public Sub WithoutSettingsTheSessionExpiredPageShowsAndIconsComeFromResources()
            _site.Cookie = Nothing
            ' Without Open the Id Nobody has no settings in the session.
            Assert.Contains("You tried to request this page direct or your session has expired!", _site.Request("UploadDialog.aspx", "Id=Nobody").Text)
            Dim icon As Byte() = _site.Request("UploadDialog.aspx", "getfile=critical.gif").Body
            ' The first four bytes are the GIF signature.
            Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(icon, 0, 4))
            ' an unknown type falls back to file_unknown.gif; ".jpg" names are sent as JPEG
            Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(_site.Request("UploadDialog.aspx", "getfile=xyz").Body, 0, 4))
            ' A JPEG file starts with the byte 0xFF.
            Assert.Equal(&HFF, _site.Request("UploadDialog.aspx", "getfile=location_web.jpg").Body(0))
        End Sub

        <Fact>
        Public Sub BrowseListsFilesAsListOrThumbnailsAndPreviewShowsTheSize()
            Open("AllowEdit=True")
            Put("red.png", 40, 30)
            Directory.CreateDirectory(Path.Combine(_dir, "inner"))
            ' The list view shows files by name and shows folders as links that call selectFolder
            ' with the subfolder's path.
            Dim list As String = Dialog("mode=browse&view=List&dir=" & Folder)
            Assert.Contains("red.png", list)
            Assert.Contains("parent.selectFolder('" & Folder & "inner/')", list)
            Dim icons As HostResponse = _site.Request("UploadDialog.aspx", "Id=Picked&mode=browse&view=Icons&dir=" & Folder)
            Assert.Contains("'red.png'", icons.Text)
            Assert.Contains("'directorybig'", icons.Text)
            ' The chosen view comes back as a UplDlgView cookie in the response headers.
            Assert.Contains(icons.Headers, Function(h) h.Contains("UplDlgView=Icons"))
            ' Preview takes the web path (/files plus the folder) and reads the image to show 40 x
            ' 30.
            Dim preview As String = Dialog("mode=preview&file=/files" & Folder & "red.png")
            Assert.Contains("40 x 30 px", preview)
            Assert.Contains("title=""Zoom out""", preview)
            Assert.Contains("mode=edit&Id=Picked&ip=/files" & Folder & "red.png", preview)
        End Sub

        <Fact>
        Public Sub EditorPreviewEncodesTheImagePathInItsAttribute()
            Open("AllowEdit=True")
            ' A double quote in the path is written as &quot;, so it cannot end the src attribute.
            Assert.Contains("<img id=""EditImg"" src=""/files/a&quot;b.png?trick_cache=", Dialog("mode=editpreview&r=true&ip=/files/a""b.png"))
        End Sub

        <Fact>
        Public Sub PreviewImageEncodesPathAndSizeInItsAttributes()
            Open()
            ' The width and height values are encoded the same way as the path.
            Assert.Contains("<img id=""previewimage"" src=""/files/a&quot;b.png"" width=""4&quot;"" height=""3&quot;""", Dialog("mode=previewimage&ip=/files/a""b.png&iw=4""&ih=3"""))
        End Sub

        <Fact>
        Public Sub CreateRenameAndDeleteNeedTheirAllowFlags()
            Dim file As String = Put("a.png", 4, 4)
            ' The default settings grant none of create, rename or delete, so the three requests
            ' leave everything as it was.
            Open()
            Dialog("createfolder=" & Folder & "made")
            Dialog("rename=/files" & Folder & "a.png&newname=b.png")
            Dialog("delete=/files" & Folder & "a.png")
            Assert.False(Directory.Exists(Path.Combine(_dir, "made")))
            Assert.True(IO.File.Exists(file))

            ' Open starts a new session with all three flags set.
            Open("AllowCreateDirectory=True&AllowRename=True&AllowDelete=True")
            Dialog("createfolder=" & Folder & "made")
            Assert.True(Directory.Exists(Path.Combine(_dir, "made")))
            ' After a rename the dialog selects the new file.
            Assert.Contains("selectedfile=/files" & Folder & "b.png", Dialog("rename=/files" & Folder & "a.png&newname=b.png"))
            Assert.True(IO.File.Exists(Path.Combine(_dir, "b.png")))
            Dialog("delete=/files" & Folder & "b.png")
            Assert.False(IO.File.Exists(Path.Combine(_dir, "b.png")))
        End Sub

        <Fact>
        Public Sub ActionsStayInsideTheUploadDirectory()
            Open("AllowCreateDirectory=True&AllowRename=True&AllowDelete=True")
            Dim config As String = Path.Combine(_site.Root, "web.config")
            ' /web.config is taken as a path below the upload root, so the site's own web.config
            ' stays.
            Dialog("delete=/web.config")
            Assert.True(IO.File.Exists(config))
            ' A leading /.. does not reach above the upload root.
            Dialog("createfolder=/../outside")
            Assert.False(Directory.Exists(Path.Combine(_site.Root, "outside")))
            Put("c.png", 4, 4)
            ' A new name containing ../.. is not followed, so the file stays where it was.
            Dialog("rename=/files" & Folder & "c.png&newname=../../c.png")
            Assert.False(IO.File.Exists(Path.Combine(_site.Root, "c.png")))
            Assert.True(IO.File.Exists(Path.Combine(_dir, "c.png")))
        End Sub

        <Fact>
        Public Sub ARequestHandledWhileAnotherRunsLeavesThatPageWhole()
            Open()
            Put("a.png", 4, 4)
            ' a named pipe holds the browse in the middle of its listing until the other request is done
            Dim pipe As String = Path.Combine(_dir, "slow.png")
            ' Reading a FIFO blocks until a writer opens it.
            Process.Start("mkfifo", """" & pipe & """").WaitForExit()
            Dim browse = Threading.Tasks.Task.Run(Function() Dialog("mode=browse&view=List&dir=" & Folder))
            ' The pause gives the browse request time to reach the pipe before the second request
            ' runs.
            Threading.Thread.Sleep(500)
            Dialog("mode=loading")
            ' Writing into the pipe lets the blocked browse finish, and its page still has to list
            ' a.png.
            IO.File.WriteAllBytes(pipe, UploadSite.MakeImage(4, 4, Color.Blue))
            Assert.Contains(">a.png</a>", browse.Result)
        End Sub

        <Fact>
        Public Sub BrowseStaysInsideTheUploadDirectory()
            Open()
            IO.File.WriteAllBytes(Path.Combine(_site.Root, "above.png"), UploadSite.MakeImage(4, 4, Color.Blue))
            ' As a dir, /../ stays at the upload root, so a file in the site root is not listed.
            Assert.DoesNotContain("above.png", Dialog("mode=browse&view=List&dir=/../"))
        End Sub

        <Fact>
        Public Sub AFolderThatCannotBeMadeIsNamedInTheAlertAsAScriptString()
            Open("AllowCreateDirectory=True")
            Assert.Contains("alert('The directory ""/../a\u0027b"" could not be created.');", Dialog("createfolder=/../a'b"))
        End Sub

        <Fact>
        Public Sub UploadSavesIntoTheChosenFolderAndGoesBackWithTheFile()
            Open()
            Dim page As String = Upload("up.png", "image/png", UploadSite.MakeImage(10, 10, Color.Blue))
            Assert.True(IO.File.Exists(Path.Combine(_dir, "up.png")))
            ' After saving, the top window goes back to the dialog with the new file selected.
            Assert.Contains("top.location.href='UploadDialog.aspx?Id=Picked&selectedfile=" & Folder & "up.png'", page)
        End Sub

        <Fact>
        Public Sub UploadRefusesWrongTypeExistingNameAndTooManyBytes()
            Open()
            ' The default allows only .jpg, .gif and .png, and the refused file is not saved.
            Assert.Contains("alert('The selected files type is not .jpg, .gif or .png.');", Upload("t.txt", "text/plain", New Byte() {65}))
            Assert.False(IO.File.Exists(Path.Combine(_dir, "t.txt")))
            Put("same.png", 4, 4)
            ' An existing name is not overwritten: the stored image is still 4 px wide, not 5.
            Assert.Contains("The selected file already exists!", Upload("same.png", "image/png", UploadSite.MakeImage(5, 5, Color.Blue)))
            Assert.Equal(4, SizeOf(Path.Combine(_dir, "same.png")).Width)

            Open("AllowUpload=True&MaxBytes=50")
            ' MaxBytes=50 sets the limit named in the message, and the oversized file is not kept.
            Assert.Contains("The selected files size is bigger than 50", Upload("big.png", "image/png", UploadSite.MakeImage(10, 10, Color.Blue)))
            Assert.False(IO.File.Exists(Path.Combine(_dir, "big.png")))
        End Sub

        <Fact>
        Public Sub UploadRefusesAnExtensionNotAllowedThoughTheTypeIs()
            Open()
            ' The extension is checked even when the content type is an accepted image type.
            Assert.Contains("alert('The selected files type is not .jpg, .gif or .png.');", Upload("t.txt", "image/png", New Byte() {65}))
            Assert.False(IO.File.Exists(Path.Combine(_dir, "t.txt")))
        End Sub

        <Fact>
        Public Sub UploadDeletesImagesOutsideTheDimensions()
            Open("AllowUpload=True&MinWidth=20&MaxWidth=30")
            Dim page As String = Upload("wide.png", "image/png", UploadSite.MakeImage(40, 10, Color.Blue))
            ' A width of 40 lies outside 20 to 30, so the saved file is removed after the check.
            Assert.Contains("alert('The selected file does not match the requirements. Accepted are files with a width from 20 px to 30 px.');", page)
            Assert.False(IO.File.Exists(Path.Combine(_dir, "wide.png")))
            ' A width of 25 lies inside the range, so the file is kept.
            Upload("fits.png", "image/png", UploadSite.MakeImage(25, 10, Color.Blue))
            Assert.True(IO.File.Exists(Path.Combine(_dir, "fits.png")))
        End Sub

        ''' <summary>
        ''' Opens the editor on the given image in this test's folder and posts the name and value
        ''' pairs passed as fields.
        ''' </summary>
        Private Function Edit(name As String, ParamArray fields As String()) As String
            Return _site.Request("UploadDialog.aspx", "mode=edit&Id=Picked&ip=/files" & Folder & name, fields).Text
        End Function

        <Fact>
        Public Sub EditorScalesAndSavesOverTheOriginal()
            Open("AllowEdit=True")
            Dim file As String = Put("e.png", 40, 30)
            ' With no pending change, Save is disabled.
            Assert.Contains("name=""Save"" value=""Save"" disabled", Edit("e.png"))
            ' Scaling writes a .tmp copy beside the original, which stays 40 x 30 until Save.
            Edit("e.png", "ImgWidth", "20", "ImgHeight", "15", "scale", "Scale")
            Assert.Equal(New Size(20, 15), SizeOf(file & ".tmp"))
            Assert.Equal(New Size(40, 30), SizeOf(file))
            ' Save replaces the original with the temp copy and removes the temp.
            Edit("e.png", "Save", "Save")
            Assert.Equal(New Size(20, 15), SizeOf(file))
            Assert.False(IO.File.Exists(file & ".tmp"))
        End Sub

        <Fact>
        Public Sub EditorCropsRightBottomEdgesAndSavesAsANewName()
            Open("AllowEdit=True")
            Dim file As String = Put("c.png", 40, 30)
            ' The four crop values give 25 - 5 = 20 by 19 - 4 = 15, the size checked next.
            Edit("c.png", "ImgC7", "5", "ImgC8", "4", "ImgC3", "25", "ImgC4", "19", "CropImg", "Crop")
            Assert.Equal(New Size(20, 15), SizeOf(file & ".tmp"))
            ' Rotating by 90 degrees acts on the temp copy and swaps its sides: 20 x 15 becomes 15
            ' x 20.
            Edit("c.png", "rotate", "Rotate", "RotateDegrees", "90")
            Assert.Equal(New Size(15, 20), SizeOf(file & ".tmp"))
            ' Save As writes the temp copy under the name in sfn and removes the temp, leaving the
            ' original untouched.
            Edit("c.png", "SaveAs", "Save As...", "sfn", "cropped.png")
            Assert.Equal(New Size(15, 20), SizeOf(Path.Combine(_dir, "cropped.png")))
            Assert.Equal(New Size(40, 30), SizeOf(file))
            Assert.False(IO.File.Exists(file & ".tmp"))
        End Sub

        <Fact>
        Public Sub EditorEffectsChangeTheTempCopyAndCancelDropsIt()
            Open("AllowEdit=True")
            Dim file As String = Put("g.png", 8, 8)
            ' Each effect has to change the temp copy: the first one starts from the original,
            ' each later one from the previous temp.
            For Each effect As String In New String() {"greyscale", "brightnesspos", "brightnessneg", "blur", "sharpen"}
                Dim before As Byte() = IO.File.ReadAllBytes(If(IO.File.Exists(file & ".tmp"), file & ".tmp", file))
                Edit("g.png", effect, effect)
                Assert.True(IO.File.Exists(file & ".tmp") AndAlso Not before.SequenceEqual(IO.File.ReadAllBytes(file & ".tmp")), effect)
            Next
            ' The field name Cancle is the one the editor reads; cancelling deletes the temp copy,
            ' and the sampled pixel still has the original color.
            Edit("g.png", "Cancle", "Cancel")
            Assert.False(IO.File.Exists(file & ".tmp"))
            Using bmp As New Bitmap(file)
                Assert.Equal(Color.FromArgb(200, 40, 20).ToArgb(), bmp.GetPixel(1, 1).ToArgb())
            End Using
        End Sub

        <Fact>
        Public Sub EditorBlurAndSharpenWorkFromTheUnchangedImage()
            Open("AllowEdit=True")
            ' grey 100 with a column of grey 140 at x = 6
            Using bmp As New Bitmap(12, 12)
                For y As Integer = 0 To 11
                    For x As Integer = 0 To 11
                        bmp.SetPixel(x, y, If(x = 6, Color.FromArgb(140, 140, 140), Color.FromArgb(100, 100, 100)))
                    Next
                Next
                bmp.Save(Path.Combine(_dir, "s.png"), Imaging.ImageFormat.Png)
            End Using
            ' Each row gives an effect and the expected red values at x = 5 and x = 6: blur takes
            ' 100 and 140 to 108 and 124, and sharpen takes them to 60 and 220.
            For Each effect As String() In New String()() {New String() {"blur", "108", "124"}, New String() {"sharpen", "60", "220"}}
                Edit("s.png", effect(0), effect(0))
                Using bmp As New Bitmap(Path.Combine(_dir, "s.png.tmp"))
                    ' Only rows 3 to 8 are checked, away from the top and bottom edges.
                    For y As Integer = 3 To 8
                        Assert.Equal(CInt(effect(1)), CInt(bmp.GetPixel(5, y).R))
                        Assert.Equal(CInt(effect(2)), CInt(bmp.GetPixel(6, y).R))
                    Next
                End Using
                ' Cancelling before the next effect makes sharpen start from the unchanged image,
                ' not from the blurred one.
                Edit("s.png", "Cancle", "Cancel")
            Next
        End Sub
    End Class
End Namespace
