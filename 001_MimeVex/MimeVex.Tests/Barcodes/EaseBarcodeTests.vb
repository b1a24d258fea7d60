Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports MimeVex.Barcode
Imports Fmt = ZXing.BarcodeFormat

Public Class EaseBarcodeTests

    ''' <summary>
    ''' Each row holds the symbology, the text, the rotation, the ZXing format and the expected
    ''' text, which includes check digits because AddCheckDigit is on. I25 "12345" gains 7 (5·3 + 4
    ''' + 3·3 + 2 + 1·3 = 33), which also makes the digit count even. BookLand drops the ISBN's own
    ''' check digit 2, prefixes 978 and adds EAN check 7. For "a+b" in full-ASCII Code 39, the codes
    ''' +A /K +B sum to 163, and 163 mod 43 = 34 gives the check character Y.
    ''' </summary>
    Public Shared ReadOnly Property Symbols As IEnumerable(Of Object())
        Get
            Return New List(Of Object()) From {
                New Object() {Symbology.Code128, "Ease-128 b", Rotation.Clockwise_Zero_Degree, Fmt.CODE_128, "Ease-128 b"},
                New Object() {Symbology.EAN13, "590123412345", Rotation.Clockwise_90_Degree, Fmt.EAN_13, "5901234123457"},
                New Object() {Symbology.I25, "12345", Rotation.Clockwise_180_Degree, Fmt.ITF, "123457"},
                New Object() {Symbology.Code39ASCII, "a+b", Rotation.Clockwise_Zero_Degree, Fmt.CODE_39, "a+bY"},
                New Object() {Symbology.BookLand, "0-306-40615-2", Rotation.Clockwise_Zero_Degree, Fmt.EAN_13, "9780306406157"},
                New Object() {Symbology.PDF417, "HELLO PDF417", Rotation.Clockwise_270_Degree, Fmt.PDF_417, "HELLO PDF417"},
                New Object() {Symbology.DataMatrix, "Data Matrix 2D", Rotation.Clockwise_90_Degree, Fmt.DATA_MATRIX, "Data Matrix 2D"}}
        End Get
    End Property

    ' Needs a display: the run goes through xvfb-run.
    <Theory, MemberData(NameOf(Symbols))>
    Public Sub PictureHoldsTheSymbolAtResolution(ByVal symbology As Symbology, ByVal text As String, ByVal rotation As Rotation, ByVal format As Fmt, ByVal expected As String)
        Using ctl As New EaseWinControl()
            ' Without this, the expected texts in Symbols would have no check characters.
            ctl.AddCheckDigit = True
            ' ZXing finds a DataMatrix off the image centre only as a pure barcode: no comment.
            ctl.TopComment = ""
            ctl.SymbologyID = symbology
            ctl.TextToEncode = text
            ctl.Rotation = rotation
            ' Picture is rendered at 300 dpi, unlike the screen pass below.
            Dim pic As Bitmap = ctl.Picture
            Assert.Equal(300.0F, pic.HorizontalResolution)
            Dim sideways As Boolean = rotation = Rotation.Clockwise_90_Degree OrElse rotation = Rotation.Clockwise_270_Degree
            ' The 240 × 150 control is scaled from 96 to 300 dpi with integer division. Upright,
            ' 150 × 300 \ 96 = 468 px high; sideways, 240 × 300 \ 96 = 750 px.
            Assert.Equal(If(sideways, 240 * 300 \ 96, 150 * 300 \ 96), pic.Height)
            Dim ms As New MemoryStream()
            pic.Save(ms, ImageFormat.Png)
            Dim r As New ZXing.BarcodeReader()
            r.Options.TryHarder = True
            r.Options.UseCode39ExtendedMode = True
            ' Only DataMatrix is read as a pure barcode; linear formats are scanned normally.
            r.Options.PureBarcode = format = Fmt.DATA_MATRIX
            r.Options.PossibleFormats = New List(Of Fmt) From {format}
            ms.Position = 0
            ' The decoder reads the PNG bytes back rather than the live bitmap, so the saved file
            ' itself must hold the symbol.
            Using bmp As New Bitmap(ms)
                ' Turned back, so the pure DataMatrix reader finds its L pattern.
                bmp.RotateFlip(Back(rotation))
                Dim result As ZXing.Result = r.Decode(bmp)
                Assert.NotNull(result)
                Assert.Equal(expected, result.Text)
            End Using
            ' The screen pass paints the same symbol.
            Using screen As New Bitmap(240, 150)
                ctl.DrawToBitmap(screen, New Rectangle(0, 0, 240, 150))
                Dim ink As Integer = 0
                ' Every other row is sampled, and a pixel counts as ink when its brightness is
                ' below 0.5. More than 100 such pixels shows that something was painted, but not
                ' that it decodes.
                For y As Integer = 0 To 149 Step 2
                    For x As Integer = 0 To 239
                        If screen.GetPixel(x, y).GetBrightness() < 0.5 Then ink += 1
                    Next
                Next
                Assert.True(ink > 100)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TextMarginIsInMils()
        Using ctl As New EaseWinControl()
            ctl.TopComment = ""
            ctl.TextMargin = 0
            ' A margin of 0 gives the baseline row from which the 30 px shift is measured.
            Dim textTop0 As Integer = FirstInkRowBelowBars(ctl.Picture)
            ctl.TextMargin = 100
            ' 100 mils at 300 dpi are 30 px.
            Assert.Equal(textTop0 + 30, FirstInkRowBelowBars(ctl.Picture))
        End Using
    End Sub

    <Fact>
    Public Sub AFiveMilNarrowBarIsDrawn()
        Using ctl As New EaseWinControl()
            ctl.TopComment = ""
            ' Five mils at 300 dpi are 5 / 1000 × 300 = 1.5 px per narrow bar. Even so, the
            ' default Code 39 text must still decode.
            ctl.NarrowBarWidth = 5
            Dim ms As New MemoryStream()
            ctl.Picture.Save(ms, ImageFormat.Png)
            ' Neither symbology nor text is set, so this is the control's default Code 39 text.
            Assert.Equal("12345678902", DecodeStream(ms, Fmt.CODE_39).Text)
        End Using
    End Sub

    ''' <summary>
    ''' Each case returns the opposite turn; for example, 90° clockwise is undone by 270° clockwise.
    ''' Zero degrees falls through to no turn.
    ''' </summary>
    Private Shared Function Back(ByVal rotation As Rotation) As RotateFlipType
        Select Case rotation
            Case Rotation.Clockwise_90_Degree : Return RotateFlipType.Rotate270FlipNone
            Case Rotation.Clockwise_180_Degree : Return RotateFlipType.Rotate180FlipNone
            Case Rotation.Clockwise_270_Degree : Return RotateFlipType.Rotate90FlipNone
        End Select
        Return RotateFlipType.RotateNoneFlipNone
    End Function

    ''' <summary>
    ''' The scan runs row by row and returns the first row that holds any dark pixel. It returns −1
    ''' when none is found, which makes the comparison in TextMarginIsInMils fail.
    ''' </summary>
    Private Shared Function FirstInkRowBelowBars(ByVal pic As Bitmap) As Integer
        ' Bars run from the top margin (60 px) for 300 px; the text starts below them.
        For y As Integer = 361 To pic.Height - 1
            For x As Integer = 0 To pic.Width - 1
                If pic.GetPixel(x, y).GetBrightness() < 0.5 Then Return y
            Next
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The page's img tag points at ImageService.axd, which the mapped handler answers.
    ''' </summary>
    <Fact>
    Public Sub EaseWebControlIsAnsweredByImageService()
        Dim site As SiteHost = TestSite.Host()
        Dim page As Object() = site.Get("EasePage.aspx", "")
        Assert.Equal(200, CInt(page(0)))
        Dim html As String = System.Text.Encoding.UTF8.GetString(CType(page(2), Byte()))
        ' The src must begin with ImageService.axd inside double quotes, and the captured query is
        ' sent on as it stands.
        Dim m As Match = Regex.Match(html, "<img src=""ImageService.axd\?([^""]*)""")
        Assert.True(m.Success, html)
        Dim img As Object() = site.Get("ImageService.axd", m.Groups(1).Value)
        Assert.Equal(200, CInt(img(0)))
        ' EasePage sets no image type, so JPEG is the default the handler answers with.
        Assert.Equal("image/jpeg", CStr(img(1)))
        Assert.Equal("12345678902", DecodeStream(New MemoryStream(CType(img(2), Byte())), Fmt.CODE_39).Text)
    End Sub

    ''' <summary>
    ''' The escaped text, colours and format of the query reach the image.
    ''' </summary>
    <Fact>
    Public Sub QueryEscapesComeBackAsTheText()
        Dim ctl As New EaseWebControl()
        ctl.SymbologyID = Symbology.DataMatrix
        ' The text mixes a space, &, a brace, control character 5, a tilde, é and a digit, so each
        ' must survive the query escaping that RenderControl writes.
        ctl.TextToEncode = "a b&c{" & ChrW(5) & "~" & ChrW(233) & "9"
        ctl.ImageType = ImageType.Png
        ctl.TopComment = ""
        ctl.ForeColor = Color.FromArgb(255, 0, 0, 128)
        ctl.Rotation = Rotation.Clockwise_90_Degree
        Dim sw As New StringWriter()
        ' Rendering the control directly, without a page, yields the img markup whose
        ' ImageService.axd query the regex takes.
        ctl.RenderControl(New HtmlTextWriter(sw))
        Dim query As String = Regex.Match(sw.ToString(), "ImageService.axd\?([^""]*)").Groups(1).Value
        Dim img As Object() = TestSite.Host().Get("ImageService.axd", query)
        Assert.Equal("image/png", CStr(img(1)))
        Using bmp As New Bitmap(New MemoryStream(CType(img(2), Byte())))
            ' Rotated: the 240 x 150 control gives a 150 x 240 image.
            Assert.Equal(New Size(150, 240), bmp.Size)
            ' Turning 270° clockwise undoes the 90° rotation so the pure DataMatrix reader sees
            ' the symbol upright.
            bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Dim r As New ZXing.BarcodeReader()
            r.Options.PureBarcode = True
            ' The whole TextToEncode is compared, so any character lost or changed in escaping
            ' fails the test.
            Assert.Equal(ctl.TextToEncode, r.Decode(bmp).Text)
        End Using
    End Sub

    <Fact>
    Public Sub TabBeforeADigitComesBackAsTheText()
        Dim ctl As New EaseWebControl()
        ctl.SymbologyID = Symbology.DataMatrix
        ' A tab directly followed by a digit is the sequence under test.
        ctl.TextToEncode = "a" & vbTab & "5"
        ctl.ImageType = ImageType.Png
        ctl.TopComment = ""
        Dim sw As New StringWriter()
        ctl.RenderControl(New HtmlTextWriter(sw))
        Dim query As String = Regex.Match(sw.ToString(), "ImageService.axd\?([^""]*)").Groups(1).Value
        Using bmp As New Bitmap(New MemoryStream(CType(TestSite.Host().Get("ImageService.axd", query)(2), Byte())))
            Dim r As New ZXing.BarcodeReader()
            r.Options.PureBarcode = True
            Assert.Equal(ctl.TextToEncode, r.Decode(bmp).Text)
        End Using
    End Sub
End Class
