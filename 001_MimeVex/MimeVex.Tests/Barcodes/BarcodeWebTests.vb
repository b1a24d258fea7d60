Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI.Barcodes
Imports Fmt = ZXing.BarcodeFormat

Public Class BarcodeWebTests
    ''' <summary>
    ''' The page's img tag points at Barcode.aspx, which the mapped BarcodeHandler answers.
    ''' </summary>
    <Fact>
    Public Sub BarcodeImageIsAnsweredByTheHandler()
        Dim site As SiteHost = TestSite.Host()
        ' Get returns the status code at index 0, the content type at 1 and the body bytes at 2,
        ' as every test here indexes it.
        Dim page As Object() = site.Get("BarcodePage.aspx", "")
        Assert.Equal(200, CInt(page(0)))
        Dim html As String = System.Text.Encoding.UTF8.GetString(CType(page(2), Byte()))
        ' This takes the first img tag's src attribute. The value is HTML-encoded in the markup,
        ' so the next line turns &amp; back into & before it is used as a query.
        Dim m As Match = Regex.Match(html, "<img[^>]*src=""([^""]*)""")
        Assert.True(m.Success, html)
        Dim src As String = HttpUtility.HtmlDecode(m.Groups(1).Value)
        ' TrimStart lets the URL be either relative or rooted with a slash.
        Assert.StartsWith("Barcode.aspx?", src.TrimStart("/"c))
        ' Everything after the first "?" is sent as the query string.
        Dim img As Object() = site.Get("Barcode.aspx", src.Substring(src.IndexOf("?"c) + 1))
        Assert.Equal(200, CInt(img(0)))
        ' The page sets no image format, so GIF is the default the handler must answer with.
        Assert.Equal("image/gif", CStr(img(1)))
        Dim ms As New MemoryStream(CType(img(2), Byte()))
        ' The markup's Data="Web &amp; 128" must survive HTML decoding and query escaping and come
        ' back as a literal ampersand.
        Assert.Equal("Web & 128", DecodeStream(ms, Fmt.CODE_128).Text)
    End Sub

    ''' <summary>
    ''' What the query carries is what the handler draws: the handler's image equals the
    ''' control's own.
    ''' </summary>
    <Fact>
    Public Sub QueryCarriesEverySetting()
        Dim bi As New BarcodeImage()
        bi.BarcodeType = BarcodeType.UPCA_5
        bi.Data = "03600029145"
        bi.AddOnData = "52495"
        ' The ampersand and spaces make the caption depend on correct query escaping.
        bi.Caption = "caption & more"
        bi.ForeColor = Color.DarkBlue
        bi.BackColor = Color.FromArgb(250, 240, 200)
        bi.Orientation = BarcodeOrientation.TopFacing
        bi.TextPosition = BarcodeTextPosition.Above
        bi.AddOnTextPosition = BarcodeTextPosition.Below
        bi.ShowCode39StartStop = False
        bi.UpcSmallFont = False
        bi.StretchText = False
        bi.ClearAreas(BarcodeClearArea.Left) = 15
        bi.ClearAreas(BarcodeClearArea.Middle) = 12
        bi.BarTypeWidths(0) = 2
        bi.SpaceTypeWidths(0) = 2
        bi.RaiseBottomTextBy = 1.5F
        bi.Font.Size = FontUnit.Point(11)
        bi.Font.Bold = True
        bi.ImageFormat = ImageFormat.Png
        bi.Transparent = True
        bi.BarWidth = 2
        bi.BarcodeHeight = 90
        ' MakeImageUrlParams must serialise every setting above so that the handler can rebuild an
        ' identical barcode from the query alone.
        Dim query As String = bi.MakeImageUrlParams()
        Dim img As Object() = TestSite.Host().Get("Barcode.aspx", query)
        Assert.Equal("image/png", CStr(img(1)))
        Dim own As New MemoryStream()
        ' The arguments 2 and 90 must match BarWidth and BarcodeHeight above, and True must match
        ' Transparent, or the pixels would differ for reasons other than the query.
        bi.MakeImage(ImageFormat.Png, 2, 90, True, True, Nothing, own)
        own.Position = 0
        Using expected As New Bitmap(own), actual As New Bitmap(New MemoryStream(CType(img(2), Byte())))
            Assert.Equal(expected.Size, actual.Size)
            ' Every third row is sampled to keep the test fast. Every column is compared, so a bar
            ' moved by one pixel still fails.
            For y As Integer = 0 To expected.Height - 1 Step 3
                For x As Integer = 0 To expected.Width - 1
                    Assert.Equal(expected.GetPixel(x, y), actual.GetPixel(x, y))
                Next
            Next
        End Using
    End Sub
End Class
