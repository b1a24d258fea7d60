Imports System.Drawing
Imports System.Drawing.Imaging
Imports MimeVex.Web.UI.Barcodes
Imports LinearBarcode = MimeVex.Web.UI.Barcodes.Barcode
Imports Fmt = ZXing.BarcodeFormat

Public Class LinearBarcodeTests

    ' Type, data, add-on data, ZXing format (Nothing: ZXing cannot read it) and the text read back.
    Public Shared ReadOnly Property Symbols As IEnumerable(Of Object())
        Get
            ' Expected texts carry standard check digits. EAN-13 400638133393: odd positions sum
            ' to 20 and even positions to 23, so 20 + 69 = 89 and the check is 1. UPC-E 0425261
            ' expands to UPC-A 04210000526, whose check is 4. For "CODE 39", 12+24+13+14+38+3+9 =
            ' 113, and 113 mod 43 = 27 gives R. MSI 1234 gets Luhn check 4. Its mod 11 check uses
            ' weights 2 to 5 from the right: the sum is 30, 30 mod 11 = 8, and 11 − 8 = 3. Codabar
            ' is read back without its A and B start and stop characters. Add-on rows expect only
            ' the main text.
            Return New List(Of Object()) From {
                New Object() {BarcodeType.EAN13, "400638133393", Nothing, Fmt.EAN_13, "4006381333931"},
                New Object() {BarcodeType.EAN8, "9638507", Nothing, Fmt.EAN_8, "96385074"},
                New Object() {BarcodeType.UPCA, "03600029145", Nothing, Fmt.UPC_A, "036000291452"},
                New Object() {BarcodeType.UPCE, "0425261", Nothing, Fmt.UPC_E, "04252614"},
                New Object() {BarcodeType.EAN13_2, "400638133393", "12", Fmt.EAN_13, "4006381333931"},
                New Object() {BarcodeType.EAN13_5, "400638133393", "52495", Fmt.EAN_13, "4006381333931"},
                New Object() {BarcodeType.EAN8_2, "9638507", "34", Fmt.EAN_8, "96385074"},
                New Object() {BarcodeType.EAN8_5, "9638507", "90000", Fmt.EAN_8, "96385074"},
                New Object() {BarcodeType.UPCA_2, "03600029145", "07", Fmt.UPC_A, "036000291452"},
                New Object() {BarcodeType.UPCA_5, "03600029145", "12345", Fmt.UPC_A, "036000291452"},
                New Object() {BarcodeType.UPCE_2, "0425261", "99", Fmt.UPC_E, "04252614"},
                New Object() {BarcodeType.UPCE_5, "0425261", "54321", Fmt.UPC_E, "04252614"},
                New Object() {BarcodeType.CODE39, "HELLO-39", Nothing, Fmt.CODE_39, "HELLO-39"},
                New Object() {BarcodeType.CODE39CHECK, "CODE 39", Nothing, Fmt.CODE_39, "CODE 39R"},
                New Object() {BarcodeType.CODE93, "TEST93", Nothing, Fmt.CODE_93, "TEST93"},
                New Object() {BarcodeType.CODABAR, "A40156B", Nothing, Fmt.CODABAR, "40156"},
                New Object() {BarcodeType.INTERLEAVED2OF5, "12345670", Nothing, Fmt.ITF, "12345670"},
                New Object() {BarcodeType.CODE128A, "ABC-12", Nothing, Fmt.CODE_128, "ABC-12"},
                New Object() {BarcodeType.CODE128B, "Code 128b", Nothing, Fmt.CODE_128, "Code 128b"},
                New Object() {BarcodeType.CODE128C, "12345678", Nothing, Fmt.CODE_128, "12345678"},
                New Object() {BarcodeType.EAN128A, "01ABC", Nothing, Fmt.CODE_128, "01ABC"},
                New Object() {BarcodeType.EAN128B, "10lot7", Nothing, Fmt.CODE_128, "10lot7"},
                New Object() {BarcodeType.EAN128C, "0112345678901231", Nothing, Fmt.CODE_128, "0112345678901231"},
                New Object() {BarcodeType.MSIPLESSEY, "1234", Nothing, Fmt.MSI, "1234"},
                New Object() {BarcodeType.MSIPLESSEYCHECK10, "1234", Nothing, Fmt.MSI, "12344"},
                New Object() {BarcodeType.MSIPLESSEYCHECK1010, "1234", Nothing, Fmt.MSI, "123448"},
                New Object() {BarcodeType.MSIPLESSEYCHECK11, "1234", Nothing, Fmt.MSI, "12343"},
                New Object() {BarcodeType.MSIPLESSEYCHECK1110, "1234", Nothing, Fmt.MSI, "123430"},
                New Object() {BarcodeType.C2OF5, "123456", Nothing, Nothing, Nothing},
                New Object() {BarcodeType.POSTNET, "12345", Nothing, Nothing, Nothing},
                New Object() {BarcodeType.ROYALMAIL, "SN34RD1A", Nothing, Nothing, Nothing}}
        End Get
    End Property

    <Theory, MemberData(NameOf(Symbols))>
    Public Sub MakeImageEncodesTheData(ByVal type As BarcodeType, ByVal data As String, ByVal addOn As String, ByVal format As Object, ByVal expected As String)
        ' Each symbology in the table goes through the same path: set data and add-on, check
        ' validity, render, then decode.
        Dim bc As New LinearBarcode(type)
        bc.Data = data
        If addOn IsNot Nothing Then bc.AddOnData = addOn
        ' Validity is asserted before drawing, so a rejected input fails here rather than as an
        ' unreadable image.
        Assert.False(bc.DataInvalid)
        Assert.False(bc.AddOnDataInvalid)
        Dim ms As New MemoryStream()
        ' With the fourth argument True, 2 is the pixel width of one module and 80 is the image
        ' height.
        bc.MakeImage(ImageFormat.Png, 2, 80, True, False, Nothing, ms)
        If format Is Nothing Then
            ' ZXing reads none of these: the image must at least hold the symbol's bars.
            Dim bars As Integer = 0
            ' For types ZXing cannot read, the bars enumerated at module width 2 are counted
            ' instead. A count above 20 shows the data produced a real bar sequence.
            Dim be As BarEnumerator = bc.EnumerateBars(2)
            While be.MoveNext()
                bars += 1
            End While
            Assert.True(bars > 20)
            Return
        End If
        Dim result As ZXing.Result = DecodeStream(ms, CType(format, Fmt))
        Assert.NotNull(result)
        Assert.Equal(expected, result.Text)
        If addOn IsNot Nothing Then
            ' ZXing reports the add-on digits separately, under UPC_EAN_EXTENSION metadata, not in
            ' the main text.
            Assert.Equal(addOn, result.ResultMetadata(ZXing.ResultMetadataType.UPC_EAN_EXTENSION))
        End If
    End Sub

    <Fact>
    Public Sub DrawAndSaveImageHonourOrientation()
        Dim bc As New LinearBarcode(BarcodeType.CODE128B)
        bc.Data = "Rotated"
        bc.Orientation = BarcodeOrientation.LeftFacing
        Dim path As String = System.IO.Path.GetTempFileName()
        ' Sideways, the module run of 2 px per module becomes the image height and 60 becomes the
        ' width.
        bc.SaveImage(ImageFormat.Bmp, 2, 60, True, False, Nothing, path)
        Using bmp As New Bitmap(path)
            ' Sideways, the module run goes down the image.
            Assert.Equal(bc.ModuleCount * 2, bmp.Height)
            Assert.Equal(60, bmp.Width)
            Assert.Equal("Rotated", Decode(bmp, Fmt.CODE_128).Text)
        End Using
        File.Delete(path)

        ' BottomFacing is the upright default, so drawing into the 400 × 100 rectangle gives a
        ' horizontal symbol.
        bc.Orientation = BarcodeOrientation.BottomFacing
        Using bmp As New Bitmap(400, 100)
            Using g As Graphics = Graphics.FromImage(bmp)
                bc.Draw(g, New RectangleF(0, 0, 400, 100), CType(0, BarcodeDrawFlags), Nothing)
            End Using
            Assert.Equal("Rotated", Decode(bmp, Fmt.CODE_128).Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveImageReplacesALargerFile()
        Dim bc As New LinearBarcode(BarcodeType.CODE128B)
        bc.Data = "Saved"
        Dim ms As New MemoryStream()
        bc.MakeImage(ImageFormat.Bmp, 2, 60, True, False, Nothing, ms)
        Dim path As String = System.IO.Path.GetTempFileName()
        ' New Byte(n) has n + 1 elements, so the file starts ms.Length + 1001 bytes long.
        ' SaveImage must truncate it, or trailing zeros would break the byte-for-byte comparison.
        File.WriteAllBytes(path, New Byte(CInt(ms.Length) + 1000) {})
        bc.SaveImage(ImageFormat.Bmp, 2, 60, True, False, Nothing, path)
        ' This also pins SaveImage to writing exactly what MakeImage produces for the same
        ' arguments.
        Assert.Equal(ms.ToArray(), File.ReadAllBytes(path))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub DrawWithASidewaysArgumentFillsTheTargetRectangle()
        Dim bc As New LinearBarcode(BarcodeType.CODE128B)
        bc.Data = "Rotated"
        ' This is the height of the module run at 2 px per module when the barcode is drawn
        ' sideways.
        Dim height As Integer = bc.ModuleCount * 2
        ' The bitmap is wider and taller than the target rectangle, so any drawing outside the
        ' rectangle is detectable.
        Using bmp As New Bitmap(400, height + 100)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' The Orientation property stays BottomFacing; the argument turns the barcode.
                bc.Draw(g, New RectangleF(0, 0, 60, height), GraphicsUnit.World, 1.0F, BarcodeOrientation.LeftFacing,
                        bc.Font, Color.Black, Color.White, CType(0, BarcodeDrawFlags), Nothing)
            End Using
            ' Every column from x = 60 to the right edge must stay white over the full height.
            ' That shows the sideways symbol stays inside the 60 px wide target.
            For x As Integer = 60 To bmp.Width - 1
                For y As Integer = 0 To bmp.Height - 1
                    Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(x, y).ToArgb())
                Next
            Next
            Assert.Equal("Rotated", Decode(bmp, Fmt.CODE_128).Text)
        End Using
    End Sub

    <Fact>
    Public Sub PixelWidthIsRoundedDownToWholeModules()
        Dim bc As New LinearBarcode(BarcodeType.CODE128B)
        bc.Data = "ABC-123"
        Dim ms As New MemoryStream()
        ' With the fourth argument False, 400 is the whole image width, which is rounded down to
        ' whole modules. With 90 modules, for example, 400 \ 90 = 4 px per module, giving a width
        ' of 360.
        bc.MakeImage(ImageFormat.Png, 400, 100, False, False, Nothing, ms)
        ms.Position = 0
        Using bmp As New Bitmap(ms)
            Assert.Equal((400 \ bc.ModuleCount) * bc.ModuleCount, bmp.Width)
        End Using
        ' The same stream is decoded after the Bitmap read it; DecodeStream rewinds it first.
        Assert.Equal("ABC-123", DecodeStream(ms, Fmt.CODE_128).Text)
    End Sub

    <Fact>
    Public Sub TransparentPngKeepsOnlyTheBars()
        ' No data is set, so the type's default data is drawn.
        Dim bc As New LinearBarcode(BarcodeType.CODE39)
        Dim ms As New MemoryStream()
        ' The fifth argument True requests a transparent background.
        bc.MakeImage(ImageFormat.Png, 2, 40, True, True, Nothing, ms)
        ms.Position = 0
        Using bmp As New Bitmap(ms)
            ' The corner lies in the clear area, so a fully transparent pixel there shows the
            ' background was not painted.
            Assert.Equal(0, bmp.GetPixel(0, 0).A)
            Dim opaque As Boolean = False
            For x As Integer = 0 To bmp.Width - 1
                ' Row 20 is mid-height of the 40 px image. At least one fully opaque pixel there
                ' shows the bars were drawn.
                If bmp.GetPixel(x, 20).A = 255 Then opaque = True
            Next
            Assert.True(opaque)
        End Using
    End Sub

    <Fact>
    Public Sub CheckCharactersFollowEachTypesRule()
        Dim bc As New LinearBarcode(BarcodeType.EAN13)
        bc.Data = "400638133393"
        ' CheckChars holds only the computed check, while FullData is the data followed by it.
        Assert.Equal("1", bc.CheckChars)
        Assert.Equal("4006381333931", bc.FullData)
        ' A supplied check digit is accepted only when right.
        bc.Data = "4006381333931"
        Assert.False(bc.DataInvalid)
        bc.Data = "4006381333932"
        Assert.True(bc.DataInvalid)

        bc.BarcodeType = BarcodeType.POSTNET
        bc.Data = "12345"
        ' The digits sum to 15, and the check 5 brings the total to the next multiple of 10.
        Assert.Equal("123455", bc.FullData)
        bc.BarcodeType = BarcodeType.ROYALMAIL
        bc.Data = "SN34RD1A"
        Assert.Equal("SN34RD1AK", bc.FullData)
        bc.BarcodeType = BarcodeType.CODE93
        bc.Data = "TEST93"
        ' Code 93 appends two checks. C is 464 mod 47 = 41, the character "+". K, which includes
        ' C, is 617 mod 47 = 6.
        Assert.Equal("TEST93+6", bc.FullData)
        ' Code 128 check chars are hidden from the caption and name a symbol value.
        bc.BarcodeType = BarcodeType.CODE128B
        bc.Data = "AB"
        Assert.Equal("AB", bc.DefaultCaption)
        ' The start B value 104, plus A (33) at weight 1 and B (34) at weight 2, gives 205, and
        ' 205 mod 103 = 102. Only the low seven bits of the first check character are compared.
        Assert.Equal((104 + 33 * 1 + 34 * 2) Mod 103, AscW(bc.CheckChars(0)) And &H7F)
    End Sub

    <Fact>
    Public Sub InvalidDataIsRefusedPerType()
        ' Each case breaks its type's rule: a non-digit where only digits are allowed, too few
        ' digits, an odd digit count where digits are paired, or characters outside the type's
        ' set.
        Dim cases As Object()() = {
            New Object() {BarcodeType.EAN13, "40063813339A"},
            New Object() {BarcodeType.EAN8, "12345"},
            New Object() {BarcodeType.INTERLEAVED2OF5, "12345"},
            New Object() {BarcodeType.CODE128C, "123"},
            New Object() {BarcodeType.EAN128A, "abc"},
            New Object() {BarcodeType.CODE39, "a_b"},
            New Object() {BarcodeType.MSIPLESSEY, "12A"},
            New Object() {BarcodeType.POSTNET, "1234X"}}
        For Each c As Object() In cases
            Dim bc As New LinearBarcode(CType(c(0), BarcodeType))
            ' FullData is captured before the rejected SetData call, so the unchanged value can be
            ' checked afterwards.
            Dim before As String = bc.FullData
            Assert.False(bc.SetData(CStr(c(1)).ToCharArray()))
            Assert.True(bc.DataInvalid)
            ' The symbol keeps its last valid text.
            Assert.Equal(before, bc.FullData)
        Next
        ' Subset B takes lower case.
        Dim b As New LinearBarcode(BarcodeType.CODE128B)
        ' SetData returns True when the text is accepted.
        Assert.True(b.SetData("abc".ToCharArray()))
    End Sub

    <Fact>
    Public Sub AddOnTakesExactlyItsDigits()
        Dim bc As New LinearBarcode(BarcodeType.UPCA_2)
        ' The two-digit add-on rejects three digits and any non-digit; only exactly two digits
        ' pass.
        Assert.False(bc.SetAddOnData("123".ToCharArray()))
        Assert.False(bc.SetAddOnData("1A".ToCharArray()))
        Assert.True(bc.SetAddOnData("12".ToCharArray()))
        ' The stored "12" is rechecked when the type changes, and it is too short for the
        ' five-digit add-on.
        bc.BarcodeType = BarcodeType.UPCA_5
        ' Add-on data of the old type is checked again against the new one.
        Assert.True(bc.AddOnDataInvalid)
    End Sub

    <Fact>
    Public Sub InvalidDataActionDecidesWhatIsDrawn()
        Dim bc As New LinearBarcode(BarcodeType.EAN13)
        ' "bad" is rejected, so the barcode still holds the default data it was constructed with.
        bc.Data = "bad"
        bc.InvalidDataAction = InvalidDataAction.DrawBackgroundOnly
        Using img As Bitmap = ImageOf(bc)
            For x As Integer = 0 To img.Width - 1
                ' Row 30 is mid-height of the 60 px image. It must be pure white, with no bars and
                ' no message ink.
                Assert.Equal(Color.White.ToArgb(), img.GetPixel(x, 30).ToArgb())
            Next
        End Using
        ' DisplayDefaultBarcode draws the last valid symbol.
        bc.InvalidDataAction = InvalidDataAction.DisplayDefaultBarcode
        Using img As Bitmap = ImageOf(bc)
            ' The default data remains valid, so a readable EAN-13 symbol is expected.
            Assert.NotNull(Decode(img, Fmt.EAN_13))
        End Using
        ' DisplayInvalid draws a message and no bars.
        bc.InvalidDataAction = InvalidDataAction.DisplayInvalid
        Using img As Bitmap = ImageOf(bc)
            ' Decode returns Nothing because no symbol is found.
            Assert.Null(Decode(img, Fmt.EAN_13))
        End Using
    End Sub

    <Fact>
    Public Sub WidthsAndClearAreasChangeTheLayout()
        Dim bc As New LinearBarcode(BarcodeType.CODE39)
        ' This baseline is for the default "123456", since no data is set.
        Dim modules As Integer = bc.ModuleCount
        bc.ClearAreas(BarcodeClearArea.Left) = 20
        ' The test expects a left clear area of 20 to add exactly 10 modules.
        Assert.Equal(modules + 10, bc.ModuleCount)
        ' Wide bars of 2 modules instead of 3: "123456" plus start and stop has 3 wide bars a char.
        bc.BarTypeWidths(1) = 2
        ' The expected drop is 8 × 2 modules: each of the eight characters (six digits plus start
        ' and stop) has two wide bars, and each narrows by one module.
        Assert.Equal(modules + 10 - 8 * 2, bc.ModuleCount)
        Dim ms As New MemoryStream()
        bc.MakeImage(ImageFormat.Png, 2, 60, True, False, Nothing, ms)
        ' The narrower wide bars must still decode to the default data.
        Assert.Equal("123456", DecodeStream(ms, Fmt.CODE_39).Text)
    End Sub

    ''' <summary>
    ''' The MemoryStream is left open because a Bitmap built from a stream needs that stream for its
    ''' lifetime. The caller disposes the bitmap.
    ''' </summary>
    Private Shared Function ImageOf(ByVal bc As LinearBarcode) As Bitmap
        Dim ms As New MemoryStream()
        bc.MakeImage(ImageFormat.Png, 2, 60, True, False, Nothing, ms)
        ms.Position = 0
        Return New Bitmap(ms)
    End Function
End Class
