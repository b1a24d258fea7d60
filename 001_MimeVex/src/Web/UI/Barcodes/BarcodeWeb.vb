Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Carries a barcode's settings in an image URL's query (MakeHttpQueryString) and draws the
    ''' image such a query asks for (Render, behind BarcodeHandler).
    ''' </summary>
    Friend Class BarcodeWeb

        ''' <summary>
        ''' The shared ImageFormat instances whose names Render matches against the format value.
        ''' </summary>
        Private Shared ReadOnly _formats As ImageFormat() = {ImageFormat.Bmp, ImageFormat.Gif, ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Tiff}
        ''' <summary>
        ''' Fixed order of the comma list in the clear value; MakeHttpQueryString writes and Render
        ''' reads by this same order, so the fourth number is always the Bottom area's value.
        ''' </summary>
        Private Shared ReadOnly _areas As BarcodeClearArea() = {BarcodeClearArea.Left, BarcodeClearArea.Top, BarcodeClearArea.Right, BarcodeClearArea.Bottom, BarcodeClearArea.Middle}

        ''' <summary>
        ''' Round-trip, culture-free text lets the Single.Parse calls in Render recover the same
        ''' value whatever the server's culture, e.g. 1.5 never becomes 1,5.
        ''' </summary>
        Private Shared Function Num(ByVal value As Single) As String
            Return value.ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The widths in collection order, joined by commas, e.g. 1,2,3,4; SetWidths reads them
        ''' back by position.
        ''' </summary>
        Private Shared Function JoinWidths(ByVal widths As StripeTypeWidthCollection) As String
            Dim parts As New List(Of String)
            For i As Integer = 0 To widths.Count - 1
                parts.Add(widths(i).ToString())
            Next
            Return String.Join(",", parts.ToArray())
        End Function

        ''' <summary>
        ''' Writes each key Render reads: enums and the font style as their integer values, colours
        ''' as signed ARGB integers (opaque black is -16777216), and Booleans as True or False for
        ''' Boolean.Parse.
        ''' </summary>
        Public Shared Function MakeHttpQueryString(ByVal bc As Barcode, ByVal fmt As ImageFormat, ByVal w As Integer, ByVal h As Integer, ByVal isBarWidth As Boolean, ByVal transparent As Boolean, ByVal textOnly As String) As NameValueCollection
            Dim nvc As New NameValueCollection()
            nvc.Add("type", CInt(bc.BarcodeType).ToString())
            ' Data, add-on and captions are left out when Nothing; Render then keeps the new
            ' Barcode's own data and add-on, while it sets the captions to Nothing.
            If bc.Data IsNot Nothing Then nvc.Add("data", bc.Data)
            If bc.AddOnData IsNot Nothing Then nvc.Add("addon", bc.AddOnData)
            If bc.Caption IsNot Nothing Then nvc.Add("caption", bc.Caption)
            If bc.AddOnCaption IsNot Nothing Then nvc.Add("addoncaption", bc.AddOnCaption)
            ' Font name, size and style are always written together, because Render reads all
            ' three once font is present.
            nvc.Add("font", bc.Font.Name)
            nvc.Add("fontsize", Num(bc.Font.SizeInPoints))
            nvc.Add("fontstyle", CInt(bc.Font.Style).ToString())
            nvc.Add("fore", bc.ForeColor.ToArgb().ToString())
            nvc.Add("back", bc.BackColor.ToArgb().ToString())
            nvc.Add("orient", CInt(bc.Orientation).ToString())
            nvc.Add("textpos", CInt(bc.TextPosition).ToString())
            nvc.Add("addontextpos", CInt(bc.AddOnTextPosition).ToString())
            nvc.Add("halign", CInt(bc.HorizontalAlignment).ToString())
            nvc.Add("valign", CInt(bc.VerticalAlignment).ToString())
            nvc.Add("stretch", bc.StretchText.ToString())
            nvc.Add("unibar", bc.UniBarHeight.ToString())
            nvc.Add("startstop", bc.ShowCode39StartStop.ToString())
            nvc.Add("upcsmall", bc.UpcSmallFont.ToString())
            nvc.Add("aspect", bc.RetainAspectRatio.ToString())
            nvc.Add("pixel", bc.PixelAligned.ToString())
            nvc.Add("invalid", CInt(bc.InvalidDataAction).ToString())
            nvc.Add("bars", JoinWidths(bc.BarTypeWidths))
            nvc.Add("spaces", JoinWidths(bc.SpaceTypeWidths))
            Dim areas As New List(Of String)
            For Each area As BarcodeClearArea In _areas
                areas.Add(bc.ClearAreas(area).ToString())
            Next
            nvc.Add("clear", String.Join(",", areas.ToArray()))
            nvc.Add("gap", bc.InterCharSpace.ToString())
            nvc.Add("lower", Num(bc.LowerTopTextBy))
            nvc.Add("raise", Num(bc.RaiseBottomTextBy))
            nvc.Add("w", w.ToString())
            nvc.Add("h", h.ToString())
            nvc.Add("barwidth", isBarWidth.ToString())
            nvc.Add("transparent", transparent.ToString())
            ' For the shared instances ToString gives the format's name, e.g. Png, which Render
            ' maps back to that instance.
            nvc.Add("format", fmt.ToString())
            ' textonly is added only when given, and Render passes it to MakeImage as it stands.
            If textOnly IsNot Nothing Then nvc.Add("textonly", textOnly)
            Return nvc
        End Function

        Private Shared Function SetWidths(ByVal widths As StripeTypeWidthCollection, ByVal value As String) As Boolean
            ' A missing or empty value leaves the type's widths as they are; extra numbers are
            ' ignored and widths with no number keep their values, so 3,3 changes only the first
            ' two.
            If String.IsNullOrEmpty(value) Then Return False
            Dim parts As String() = value.Split(","c)
            For i As Integer = 0 To Math.Min(parts.Length, widths.Count) - 1
                ' A part that is not an integer makes Integer.Parse throw a FormatException out of
                ' Render.
                widths(i) = Integer.Parse(parts(i))
            Next
            Return True
        End Function

        ''' <summary>
        ''' Draws the image the query describes and writes it with its MIME type.
        ''' </summary>
        Public Shared Sub Render(ByVal request As HttpRequest, ByVal response As HttpResponse)
            Dim q As NameValueCollection = request.QueryString
            Dim bc As New Barcode()
            ' The type comes first: a new type brings its own widths and clear areas.
            If q("type") IsNot Nothing Then bc.BarcodeType = CType(Integer.Parse(q("type")), BarcodeType)
            ' Widths, clear areas and the gap are applied after the type, so they replace the
            ' values it brought.
            SetWidths(bc.BarTypeWidths, q("bars"))
            SetWidths(bc.SpaceTypeWidths, q("spaces"))
            If q("clear") IsNot Nothing Then
                Dim parts As String() = q("clear").Split(","c)
                For i As Integer = 0 To Math.Min(parts.Length, _areas.Length) - 1
                    bc.ClearAreas(_areas(i)) = Integer.Parse(parts(i))
                Next
            End If
            If q("gap") IsNot Nothing Then bc.InterCharSpace = Integer.Parse(q("gap"))
            If q("data") IsNot Nothing Then bc.Data = q("data")
            If q("addon") IsNot Nothing Then bc.AddOnData = q("addon")
            ' Captions are assigned even when their keys are absent, which sets them to Nothing.
            bc.Caption = q("caption")
            bc.AddOnCaption = q("addoncaption")
            If q("font") IsNot Nothing Then
                ' fontsize and fontstyle are read only when font is present, and the size is
                ' parsed with the invariant culture to match Num.
                bc.Font = New Font(q("font"), Single.Parse(q("fontsize"), CultureInfo.InvariantCulture), CType(Integer.Parse(q("fontstyle")), FontStyle))
            End If
            ' Colours are rebuilt from the signed ARGB integers, alpha included.
            If q("fore") IsNot Nothing Then bc.ForeColor = Color.FromArgb(Integer.Parse(q("fore")))
            If q("back") IsNot Nothing Then bc.BackColor = Color.FromArgb(Integer.Parse(q("back")))
            If q("orient") IsNot Nothing Then bc.Orientation = CType(Integer.Parse(q("orient")), BarcodeOrientation)
            If q("textpos") IsNot Nothing Then bc.TextPosition = CType(Integer.Parse(q("textpos")), BarcodeTextPosition)
            If q("addontextpos") IsNot Nothing Then bc.AddOnTextPosition = CType(Integer.Parse(q("addontextpos")), BarcodeTextPosition)
            If q("halign") IsNot Nothing Then bc.HorizontalAlignment = CType(Integer.Parse(q("halign")), BarcodeHorizontalAlignment)
            If q("valign") IsNot Nothing Then bc.VerticalAlignment = CType(Integer.Parse(q("valign")), BarcodeVerticalAlignment)
            If q("stretch") IsNot Nothing Then bc.StretchText = Boolean.Parse(q("stretch"))
            If q("unibar") IsNot Nothing Then bc.UniBarHeight = Boolean.Parse(q("unibar"))
            If q("startstop") IsNot Nothing Then bc.ShowCode39StartStop = Boolean.Parse(q("startstop"))
            If q("upcsmall") IsNot Nothing Then bc.UpcSmallFont = Boolean.Parse(q("upcsmall"))
            If q("aspect") IsNot Nothing Then bc.RetainAspectRatio = Boolean.Parse(q("aspect"))
            If q("pixel") IsNot Nothing Then bc.PixelAligned = Boolean.Parse(q("pixel"))
            If q("invalid") IsNot Nothing Then bc.InvalidDataAction = CType(Integer.Parse(q("invalid")), InvalidDataAction)
            If q("lower") IsNot Nothing Then bc.LowerTopTextBy = Single.Parse(q("lower"), CultureInfo.InvariantCulture)
            If q("raise") IsNot Nothing Then bc.RaiseBottomTextBy = Single.Parse(q("raise"), CultureInfo.InvariantCulture)
            ' Without w or h the image uses 1 and 50; without barwidth or transparent both are
            ' False.
            Dim w As Integer = If(q("w") Is Nothing, 1, Integer.Parse(q("w")))
            Dim h As Integer = If(q("h") Is Nothing, 50, Integer.Parse(q("h")))
            Dim isBarWidth As Boolean = q("barwidth") IsNot Nothing AndAlso Boolean.Parse(q("barwidth"))
            Dim transparent As Boolean = q("transparent") IsNot Nothing AndAlso Boolean.Parse(q("transparent"))
            ' ImageFormatToMimeType knows only the shared ImageFormat instances.
            Dim fmt As ImageFormat = ImageFormat.Gif
            ' A format value that matches none of the names, or no format key at all, leaves Gif.
            For Each f As ImageFormat In _formats
                If String.Equals(f.ToString(), q("format"), StringComparison.OrdinalIgnoreCase) Then fmt = f
            Next
            ' The image is drawn into memory first, so the content type is set before the bytes go
            ' out in one write.
            Dim ms As New MemoryStream()
            bc.MakeImage(fmt, w, h, isBarWidth, transparent, q("textonly"), ms)
            response.ContentType = Barcode.ImageFormatToMimeType(fmt)
            response.BinaryWrite(ms.ToArray())
            bc.Dispose()
        End Sub
    End Class
End Namespace
