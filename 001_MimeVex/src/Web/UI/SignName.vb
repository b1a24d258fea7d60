' Renders a signature control that, in edit mode, writes a drawing canvas and script whose strokes
' land in a hidden text box, and in view mode writes an image tag. The text box holds the
' signature as colon-separated "x~y~w~h" rectangles and backs SignatureCoordinate. Reading
' signatureHex replays those rectangles onto a white metafile sized SignatureWidth by
' SignatureHeight, converts it to WMF records and returns them as a hexadecimal string. When the
' GDI+ conversion entry point is absent, the same records are built directly from the coordinates.
' OnInit must run first, since it creates the text box that every coordinate read goes through.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Runtime.InteropServices

Namespace Web.UI
<ToolboxData("<{0}:SignName runat=server></{0}:SignName>")> _
<ToolboxBitmap(GetType(SignName), "Ico.SignName.bmp")> _
<DefaultProperty("Text")> _
Public Class SignName
    Inherits WebControl

    ''' <summary>
    ''' Pen size doubles into the CSS font size of each drawn point in edit mode, so Fine gives 2px
    ''' and Bold gives 4px.
    ''' </summary>
    Public Enum PenSizeEnum
        Fine = 1
        Bold = 2
    End Enum

    ''' <summary>
    ''' Edit renders the capture canvas and script; View renders only an image tag.
    ''' </summary>
    Public Enum DisplayModeEnum
        Edit = 1
        View = 2
    End Enum

    Private _signatureHex As String = String.Empty
    Private _signatureCoordinate As String = String.Empty
    ''' <summary>
    ''' The default canvas is 400 by 120 pixels, and the same size feeds the rendered div, the
    ''' bitmap and the WMF extent.
    ''' </summary>
    Private _signatureWidth As Integer = 400
    Private _signatureHeight As Integer = 120
    Private _penSize As PenSizeEnum = PenSizeEnum.Fine
    Private _mode As DisplayModeEnum = SignName.DisplayModeEnum.View

    ''' <summary>
    ''' Backed by the hidden text box rather than a field, so the value is whatever the client
    ''' script posted back; reading it before OnInit creates the box throws.
    ''' </summary>
    Public Property SignatureCoordinate() As String
        Get
            Return txtCoords.Text.ToString()
        End Get
        Set(ByVal value As String)
            txtCoords.Text = value
        End Set
    End Property

    Private txtCoords As TextBox

    Public Property SignatureWidth() As Integer
        Get
            Return _signatureWidth
        End Get
        Set(ByVal value As Integer)
            _signatureWidth = value
        End Set
    End Property

    Public Property SignatureHeight() As Integer
        Get
            Return _signatureHeight
        End Get
        Set(ByVal value As Integer)
            _signatureHeight = value
        End Set
    End Property

    Public Property PenSize() As PenSizeEnum
        Get
            Return _penSize
        End Get
        Set(ByVal value As PenSizeEnum)
            _penSize = value
        End Set
    End Property


    ''' <summary>
    ''' The getter recomputes the hex from the current coordinates on every read, which parses,
    ''' draws and converts each time.
    ''' </summary>
    Public Property signatureHex() As String
        Get
            Return convertCoordinatesToHex()
        End Get
        Set(ByVal value As String)
            _signatureHex = value
        End Set
    End Property

    Public Property DisplayMode() As DisplayModeEnum
        Get
            Return _mode
        End Get
        Set(ByVal value As DisplayModeEnum)
            _mode = value
        End Set
    End Property

    Private Function convertCoordinatesToHex() As String
        Dim returnValue As String = String.Empty

        ' Empty coordinates skip all drawing, so an unsigned control yields an empty string.
        If (SignatureCoordinate.Length > 0) Then
            Dim sb As New StringBuilder()
            Dim wmfStream As New IO.MemoryStream()
            Dim bmp As System.Drawing.Image = New Bitmap(SignatureWidth, SignatureHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)

            Dim g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(Brushes.White, 0, 0, bmp.Width, bmp.Height)


            Dim metafile As Imaging.Metafile = Nothing
            Try
                ' Create a Metafile and read the signature coordinates
                g.Dispose()
                g = Graphics.FromImage(bmp)
                Using g
                    Dim hdc As IntPtr = g.GetHdc()
                    ' The metafile takes its reference device from the bitmap's device context,
                    ' and the handle is released before anything is drawn into the metafile.
                    metafile = New Imaging.Metafile(wmfStream, hdc)
                    g.ReleaseHdc(hdc)
                End Using
                ' Drawing through this Graphics records EMF commands into the metafile, starting
                ' with the white bitmap as background.
                g = Graphics.FromImage(metafile)
                Using g
                    'Draw Background Image
                    g.DrawImage(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                    Using borderPen As New Pen(Color.White, 1)
                        g.DrawRectangle(borderPen, 0, 0, SignatureWidth, SignatureHeight)
                    End Using
                    Dim pen As New Pen(Color.Black, 1)

                    ' draw drawing
                    Dim coords As String() = SignatureCoordinate.Split(":"c)
                    Dim xy As String() = Nothing
                    ' Example: "10~20~1~1:30~40~1~1:" splits into three pieces, the last one
                    ' empty, and the loop runs j = 0 to 1, so the final piece is never drawn and
                    ' each entry must end with a colon. Entries without exactly four parts are
                    ' skipped, while a non-numeric part makes Single.Parse throw.
                    For j As Integer = 0 To coords.Length - 2
                        xy = coords(j).Split("~"c)
                        If xy.Length = 4 Then
                            g.DrawRectangle(pen, Single.Parse(xy(0)), Single.Parse(xy(1)), Single.Parse(xy(2)), Single.Parse(xy(3)))
                        End If
                    Next
                    pen.Dispose()

                End Using


                ' Convert EMF to WMF
                Dim wmfBuffer As Byte()
                Try
                    Dim henhmetafile As IntPtr = metafile.GetHenhmetafile()
                    ' Calling with a zero size and no buffer returns only the byte count needed.
                    ' The second call fills a buffer of that size, because ReDim's upper bound of
                    ' count minus one gives exactly count bytes.
                    Dim dwBytesRequired As UInteger = GdipEmfToWmfBits(henhmetafile, 0, Nothing, MM_ANISOTROPIC, EmfToWmfBitsFlags.EmfToWmfBitsFlagsDefault)
                    ReDim wmfBuffer(dwBytesRequired - 1)
                    GdipEmfToWmfBits(henhmetafile, dwBytesRequired, wmfBuffer, MM_ANISOTROPIC, EmfToWmfBitsFlags.EmfToWmfBitsFlagsDefault)
                    DeleteEnhMetaFile(henhmetafile)
                Catch ex As EntryPointNotFoundException
                    ' libgdiplus has no EMF to WMF conversion: the same picture is written as WMF
                    ' from the coordinates.
                    wmfBuffer = WriteWmfFromCoordinates()
                End Try


                ' Each byte becomes two uppercase hex digits, so byte 10 becomes "0A" and the
                ' string is twice the byte count.
                For i As Integer = 0 To wmfBuffer.Length - 1
                    sb.Append([String].Format("{0:X2}", wmfBuffer(i)))
                Next

                returnValue = sb.ToString()

            Finally
                ' Cleanup runs whether the conversion succeeds or throws, releasing the metafile,
                ' the bitmap and the stream.
                If g IsNot Nothing Then
                    g.Dispose()
                End If

                If metafile IsNot Nothing Then
                    metafile.Dispose()
                End If
                If bmp IsNot Nothing Then
                    bmp.Dispose()
                End If
                If wmfStream IsNot Nothing Then
                    wmfStream.Close()
                End If
            End Try

        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' The signature as WMF records without a placeable header, as GdipEmfToWmfBits gives it: a
    ''' white background, then a black 1-px rectangle per "x~y~w~h" entry.
    ''' </summary>
    Private Function WriteWmfFromCoordinates() As Byte()
        ' WMF object table indexes follow creation order: 0 is the white solid brush, 1 the white
        ' pen, 2 the black pen and 3 the null brush.
        Dim doc As New Oxage.Wmf.WmfDocument()
        doc.Width = SignatureWidth
        doc.Height = SignatureHeight
        doc.AddCreateBrushIndirect(Color.White, Oxage.Wmf.BrushStyle.BS_SOLID, Oxage.Wmf.HatchStyle.HS_HORIZONTAL)
        doc.AddCreatePenIndirect(Color.White, Oxage.Wmf.PenStyle.PS_SOLID, 1)
        doc.AddCreatePenIndirect(Color.Black, Oxage.Wmf.PenStyle.PS_SOLID, 1)
        doc.AddCreateBrushIndirect(Color.White, Oxage.Wmf.BrushStyle.BS_NULL, Oxage.Wmf.HatchStyle.HS_HORIZONTAL)
        ' Selecting objects 0 and 1 paints the full-size white background rectangle.
        doc.AddSelectObject(0)
        doc.AddSelectObject(1)
        doc.AddRectangle(0, 0, SignatureWidth, SignatureHeight, 0)
        ' Switching to the black pen and the null brush makes each signature rectangle an unfilled
        ' outline, matching the GDI+ path.
        doc.AddSelectObject(2)
        doc.AddSelectObject(3)
        Dim coords As String() = SignatureCoordinate.Split(":"c)
        For j As Integer = 0 To coords.Length - 2
            Dim xy As String() = coords(j).Split("~"c)
            If xy.Length = 4 Then
                ' Coordinates are parsed as Single and then rounded to Integer by CInt, because
                ' these records take whole numbers.
                doc.AddRectangle(CInt(Single.Parse(xy(0))), CInt(Single.Parse(xy(1))), CInt(Single.Parse(xy(2))), CInt(Single.Parse(xy(3))), 0)
            End If
        Next
        Using ms As New IO.MemoryStream()
            doc.Save(ms)
            Dim bytes As Byte() = ms.ToArray()
            ' Oxage.Wmf always writes the 22-byte placeable header (D7 CD C6 9A ...).
            If bytes.Length > 22 AndAlso bytes(0) = &HD7 AndAlso bytes(1) = &HCD AndAlso bytes(2) = &HC6 AndAlso bytes(3) = &H9A Then
                ' The upper bound bytes.Length - 23 gives an array of bytes.Length - 22 elements,
                ' so 100 saved bytes leave 78 record bytes.
                Dim records(bytes.Length - 23) As Byte
                Array.Copy(bytes, 22, records, 0, records.Length)
                Return records
            End If
            ' Output that does not start with the header signature is returned unchanged.
            Return bytes
        End Using
    End Function

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        ' The text box is created in OnInit so it is in the control tree before postback data is
        ' loaded. The display:none style hides it while it still posts its value with the form.
        txtCoords = New TextBox()
        txtCoords.ID = "txtCoords"
        txtCoords.Style.Add("display", "none")
        Me.Controls.Add(txtCoords)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' This mapping mode is passed to both conversion calls and lets the x and y axes scale
    ''' independently.
    ''' </summary>
    Private Const MM_ANISOTROPIC As Integer = 8


    <Flags()> _
    Private Enum EmfToWmfBitsFlags

        EmfToWmfBitsFlagsDefault = &H0
        EmfToWmfBitsFlagsEmbedEmf = &H1
        EmfToWmfBitsFlagsIncludePlaceable = &H2
        EmfToWmfBitsFlagsNoXORClip = &H4

    End Enum


    ' GDI+ doesn't directly support conversion from EMF to WMF. Fortunately, it's possible to use this
    ' API, though it's not exposed in a very useful way.
    <DllImportAttribute("gdiplus.dll", EntryPoint:="GdipEmfToWmfBits")> _
    Private Shared Function GdipEmfToWmfBits(_hEmf As IntPtr, _bufferSize As UInt32, _buffer As Byte(), _
         _mappingMode As Integer, _flags As EmfToWmfBitsFlags) As UInt32

    End Function

    <DllImportAttribute("gdi32.dll", EntryPoint:="DeleteEnhMetaFile")> _
    Private Shared Function DeleteEnhMetaFile(_hEmf As IntPtr) As Boolean

    End Function


    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)


        ' Edit mode writes the style, canvas and script before the base render, so the hidden text
        ' box comes after them in the output.
        If (DisplayMode = DisplayModeEnum.Edit) Then

            writer.WriteLine("<style type=""text/css"">")
            ' The font size is the pen enum value times two, so Bold (2) gives 4px.
            writer.WriteLine(".point {position: absolute; background-color: black; color: black; width: 1px; height: 1px;font-size: " & Convert.ToInt16(_penSize) * 2 & "px}")
            writer.WriteLine("</style>")
            writer.WriteLine("<table border=""1"" cellpadding=""0"" cellspacing=""10"" ID=""Panel"">")
            writer.WriteLine("<tr>")
            writer.WriteLine("<td height=""40"" width=""120"">")
            writer.WriteLine("<div id=""Canvas"" style=""background-color: white; width: " & _signatureWidth & "px; height: " & _signatureHeight & "px""></div>")
            writer.WriteLine("</td>")
            writer.WriteLine("</tr>")
            writer.WriteLine("</table>" & vbLf)
            Dim Server As String = Me.Page.Request.PhysicalApplicationPath
            writer.WriteLine("<script language='JavaScript' src='./JS/SignatureCapture.js'></script>")
            writer.WriteLine("<script language='JavaScript'>")
            writer.WriteLine("window.onload = initialize")
            writer.WriteLine("function initialize(){")
            ' The script gets the text box's client ID, so the capture code writes coordinates
            ' into the field that posts back to SignatureCoordinate.
            writer.WriteLine(" load('" & txtCoords.ClientID & "');}")
            writer.WriteLine("</script>")

        Else
            ' View mode shows an image of the configured size loaded from another page, and this
            ' control supplies no image data itself.
            writer.WriteLine("<img src ='DisplayImage.aspx' width=" & _signatureWidth & _
                    " height=" & _signatureHeight & " />")
        End If

        ' Renders the control's own tag and its children, including the hidden text box in both
        ' modes.
        MyBase.Render(writer)
    End Sub

End Class
End Namespace
