Imports System.Drawing
Imports System.Drawing.Imaging
Imports MimeVex.Web.UI.Barcodes
Imports Fmt = ZXing.BarcodeFormat

Public Class BarcodeControlTests
    ' Needs a display: the run goes through xvfb-run.
    <Fact>
    Public Sub PaintsAndExportsTheSymbol()
        ' The test counts BarcodeChanged events only after size, type and data are set, so those
        ' three settings don't count toward the total.
        Using ctl As New BarcodeControl()
            ctl.Size = New Size(400, 120)
            ctl.BarcodeType = BarcodeType.EAN13
            ' EAN-13 takes 12 digits and the check digit is added. The odd positions sum to 17 and
            ' the even positions to 22, so 17 + 3 × 22 = 83 and the check is 10 − 3 = 7.
            ctl.Data = "590123412345"
            Dim changes As Integer = 0
            AddHandler ctl.BarcodeChanged, Sub(s, e) changes += 1
            ' Changing one element of the BarTypeWidths array must raise BarcodeChanged exactly
            ' once.
            ctl.BarTypeWidths(0) = 1
            Assert.Equal(1, changes)
            Using bmp As New Bitmap(400, 120)
                ctl.DrawToBitmap(bmp, New Rectangle(0, 0, 400, 120))
                Assert.Equal("5901234123457", Decode(bmp, Fmt.EAN_13).Text)
            End Using
            Dim ms As New MemoryStream()
            ctl.MakeImage(ImageFormat.Gif, 2, 80, True, False, Nothing, ms)
            ' DecodeStream rewinds the stream, so the MakeImage output can be read without
            ' resetting Position here.
            Assert.Equal("5901234123457", DecodeStream(ms, Fmt.EAN_13).Text)
        End Using
    End Sub
End Class
