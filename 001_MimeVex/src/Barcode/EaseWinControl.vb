Imports System.ComponentModel
Imports MimeVex.Barcode.Encoder

Namespace Barcode

    ''' <summary>
    ''' WinForm Control - create barcode in WinForm
    ''' and save barcode as a picture
    ''' </summary>
    <ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.EaseWinControl.bmp")>
    Public Class EaseWinControl

#Region "property variables"

        Private m_addcheckdigit As Boolean = True
        Private m_addcheckdigittotext As Boolean = True
        Private aspectratio As Double = 1
        Private m_backcolor As Color = Color.White
        ''' <summary>
        ''' Lengths in mils are thousandths of an inch, and pixels = mils * dpi / 1000. So 1000 here
        ''' is one inch: 300 px at 300 dpi, 96 px on screen.
        ''' </summary>
        Private m_barheight As Double = 1000
        Private m_bearerbars As Boolean = False
        Private binaryEncode As Boolean = True
        Private m_datamatrixmodulesize As Byte = 23
        Private m_datamatrixsize As DataMatrixSize = MimeVex.Barcode.DataMatrixSize.SIZE_AUTO
        Private m_encodationmode As EncodationMode = MimeVex.Barcode.EncodationMode.E_AUTO
        Private m_forecolor As Color = Color.Black
        Private m_leftmargin As Double = 200
        Private maxcols As Integer = 0
        Private maxrows As Integer = 0
        Private moduleheight As Double = 30
        Private modulewidth As Double = 10
        Private m_narrowbarwidth As Double = 10
        Private m_picture As Bitmap

        Private m_ratio As Integer = 3
        Private m_resolutiondpi As Integer = 300
        Private m_rotation As Rotation = MimeVex.Barcode.Rotation.Clockwise_Zero_Degree
        ''' <summary>
        ''' Recomputed on every draw. 3 is what the default 10 mils at 300 dpi produces anyway.
        ''' </summary>
        Private scaleratio As Integer = 3
        Private securitylevel As Integer = 9
        Private m_showtext As Boolean = True
        ''' <summary>
        ''' Matches the designer size of 240 x 150, so Picture starts at 750 x 468 at 300 dpi.
        ''' </summary>
        Private symbolHeight As Integer = 150
        Private m_symbology As Symbology = Symbology.Code39
        Private symbolWidth As Integer = 240
        Private m_text As String = "1234567890"
        Private m_textalignment As TextAlignment = MimeVex.Barcode.TextAlignment.Align_Center
        Private m_textmargin As Double = 0
        Private m_texttostretch As Boolean = True
        Private m_topcomment As String = "WinForm BARCODE CONTROL"
        Private m_topcommentleftmargin As Double = 0
        Private m_topcommenttopmargin As Double = 0
        Private m_topmargin As Double = 200
        Private truncated As Boolean = False
        Private txtFont As Font = New Font("Times New Roman", 10)
        Private m_visible As Boolean = True

#End Region

#Region "constructor variables"

        ''' <summary>
        ''' Constructor for EaseWinControl Class
        ''' </summary>
        Public Sub New()
            'Initial the componemt of component container
            InitializeComponent()

            ' Update draws once, and Draw_Barcode runs again below, so Picture holds an image as
            ' soon as the constructor returns.
            Update()

            'Declare the graphics for OnPaint method
            Dim g As Graphics = Me.CreateGraphics()
            'Draw the barcode with barcode Control on the screen Graphics
            'for generating barcode image and Save to file
            Draw_Barcode(g)
        End Sub

#End Region

#Region "Public Property"

        ''' <summary>
        ''' Gets or sets the property that set whether the check digit
        ''' is added to the encoded data
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(True), Description("True if including the check digit ")>
        Public Property AddCheckDigit() As Boolean
            Get
                Return m_addcheckdigit
            End Get
            Set(ByVal value As Boolean)
                ' Every setter except PDFTruncatedSymbol calls Update, so Picture reflects the new
                ' value as soon as the setter returns.
                Me.m_addcheckdigit = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set whether the check digit will
        ''' be shown in the human readable text.
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(True), Description("True if showing check digit in the human readable text")>
        Public Property AddCheckDigitToText() As Boolean
            Get
                Return m_addcheckdigittotext
            End Get
            Set(ByVal value As Boolean)
                Me.m_addcheckdigittotext = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the back color of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), Description("The back color of the control")>
        Public Overrides Property BackColor() As Color
            Get
                Return m_backcolor
            End Get
            Set(ByVal value As Color)
                Me.m_backcolor = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the height of the
        ''' bar in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(1000), Description("The height of the bar in mils")>
        Public Property BarHeight() As Double
            Get
                Return m_barheight
            End Get
            Set(ByVal value As Double)
                Me.m_barheight = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the setting of bearer bars
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(False), Description("Bearer Bars ")>
        Public Property BearerBars() As Boolean
            Get
                Return m_bearerbars
            End Get
            Set(ByVal value As Boolean)
                Me.m_bearerbars = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the encodation method of
        ''' datamatrix 2D symbology
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(True), Description("encode binary with datamatrix ")>
        Public Property DataMatrixBinaryEncode() As Boolean
            Get
                Return binaryEncode
            End Get
            Set(ByVal value As Boolean)
                Me.binaryEncode = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the size of each module in datamatrix
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(23), Description("The size of the datamatrix module")>
        Public Property DataMatrixModuleSize() As Byte
            Get
                Return m_datamatrixmodulesize
            End Get
            Set(ByVal value As Byte)
                Me.m_datamatrixmodulesize = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the size for user preferred size for datamatrix symbology
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(MimeVex.Barcode.DataMatrixSize.SIZE_AUTO), Description("The prefer encode format of the datamatrix")>
        Public Property DataMatrixSize() As DataMatrixSize
            Get
                Return m_datamatrixsize
            End Get
            Set(ByVal value As DataMatrixSize)
                Me.m_datamatrixsize = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the encodation mode for the datamatrix
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(MimeVex.Barcode.EncodationMode.E_AUTO), Description("The encodation mode of the datamatrix")>
        Public Property EncodationMode() As EncodationMode
            Get
                Return m_encodationmode
            End Get
            Set(ByVal value As EncodationMode)
                Me.m_encodationmode = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font of human readable text in the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), Description("The font for the text in the control")>
        Public Overrides Property Font() As Font
            Get
                ' Reads and writes txtFont, not the base control font, and redraws on change.
                Return txtFont
            End Get
            Set(ByVal value As Font)
                Me.txtFont = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the foreadd color of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), Description("The fore color of the control")>
        Public Overrides Property ForeColor() As Color
            Get
                Return m_forecolor
            End Get
            Set(ByVal value As Color)
                Me.m_forecolor = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the symbol height of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(150), Description("The height of the control in pixel")>
        Public Shadows Property Height() As Integer
            Get
                Return symbolHeight
            End Get
            Set(ByVal value As Integer)
                ' Shadows hides Control.Height, so the control's own size is unchanged. The value
                ' sets the height of Picture, while the on-screen symbol keeps using
                ' ClientRectangle.
                Me.symbolHeight = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the left margin
        ''' of the barcode in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(200), Description("The left margin of the barcode")>
        Public Property LeftMargin() As Double
            Get
                Return m_leftmargin
            End Get
            Set(ByVal value As Double)
                Me.m_leftmargin = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the width of narrow bar
        ''' in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(10), Description("The width of the narrow bar in mils")>
        Public Property NarrowBarWidth() As Double
            Get
                Return m_narrowbarwidth
            End Get
            Set(ByVal value As Double)
                Me.m_narrowbarwidth = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the ratio of the
        ''' overall height to width
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(1), Description("The ratio of the overall height to width")>
        Public Property PDFAspectRatio() As Double
            Get
                Return aspectratio
            End Get
            Set(ByVal value As Double)
                Me.aspectratio = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the maximum number of
        ''' codeword colums in PDF417 symbol
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(0), Description("the maximum number of codeword columns in a PDF417 symbol")>
        Public Property PDFMaxCols() As Integer
            Get
                Return maxcols
            End Get
            Set(ByVal value As Integer)
                Me.maxcols = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the maximum number of
        ''' codeword rows in PDF417 symbol
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(0), Description("the maximum number of codeword rows in a PDF417 symbol")>
        Public Property PDFMaxRows() As Integer
            Get
                Return maxrows
            End Get
            Set(ByVal value As Integer)
                Me.maxrows = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the height in mls of the
        ''' module in an PDF417 symbol
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(30), Description("The height of the module in a PDF417 symbol")>
        Public Property PDFModuleHeight() As Double
            Get
                Return moduleheight
            End Get
            Set(ByVal value As Double)
                Me.moduleheight = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the width in mils of the
        ''' module in an PDF417
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(10), Description("The width of the module in a PDF417 symbol")>
        Public Property PDFModuleWidth() As Double
            Get
                Return modulewidth
            End Get
            Set(ByVal value As Double)
                Me.modulewidth = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the security level of
        ''' an PDF417 symbol
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(9), Description("The security level of PDF417 symbol")>
        Public Property PDFSecurityLevel() As Integer
            Get
                Return securitylevel
            End Get
            Set(ByVal value As Integer)
                Me.securitylevel = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set whether the PDF417 symbol
        ''' is truncated
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(False), Description("True if setting for truncated")>
        Public Property PDFTruncatedSymbol() As Boolean
            Get
                Return truncated
            End Get
            Set(ByVal value As Boolean)
                ' This setter does not call Update. Picture keeps the earlier symbol until another
                ' setter runs or the control paints or resizes.
                Me.truncated = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the picture that the control will draw in
        ''' </summary>
        <Bindable(True), Category("Barcode"), Description("The bitmap image of the control")>
        Public ReadOnly Property Picture() As Bitmap
            Get
                Return m_picture
            End Get
        End Property

        ''' <summary>
        '''  Gets or sets the ratio of bars width to narrow bar width
        ''' </summary>
        ''' <remarks>
        ''' for example, the ratio is 3, there will be 3 bars for 1 narrow bar
        ''' </remarks>
        <Bindable(True), Category("Barcode"), DefaultValue(3), Description("The ratio of width bar to narrow bar")>
        Public Property Ratio() As Integer
            Get
                Return m_ratio
            End Get
            Set(ByVal value As Integer)
                Me.m_ratio = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the resolution of the picture
        ''' </summary>
        ''' <remarks>
        ''' for example, the value is 300, the picture will be created in 300dpi
        ''' It useful to print clear picture to printer
        ''' </remarks>
        <Bindable(True), Category("Barcode"), DefaultValue(300), Description("The resolution of the picture and printer")>
        Public Property ResolutionDPI() As Integer
            Get
                Return m_resolutiondpi
            End Get
            Set(ByVal value As Integer)
                Me.m_resolutiondpi = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set the rotate of the barcode
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(MimeVex.Barcode.Rotation.Clockwise_Zero_Degree), Description("Rotate barcode image in clockwise")>
        Public Property Rotation() As Rotation
            Get
                Return m_rotation
            End Get
            Set(ByVal value As Rotation)
                Me.m_rotation = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set whether the human readable
        ''' text is visible.
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(True), Description("True if showing the human readable text")>
        Public Property ShowText() As Boolean
            Get
                Return m_showtext
            End Get
            Set(ByVal value As Boolean)
                Me.m_showtext = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Barcode Symbology of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(Symbology.Code39), Description("Select Barcode Symbology")>
        Public Property SymbologyID() As Symbology
            Get
                Return m_symbology
            End Get
            Set(ByVal value As Symbology)
                Me.m_symbology = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the alignment of the human readable text
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(MimeVex.Barcode.TextAlignment.Align_Center), Description("Human Readable Text Alignment ")>
        Public Property TextAlignment() As TextAlignment
            Get
                Return m_textalignment
            End Get
            Set(ByVal value As TextAlignment)
                Me.m_textalignment = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the string of the human readable text
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue("1234567890"), Description("The message to be encoded")>
        Public Property TextToEncode() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                Me.m_text = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or set the top magin of the human readable text in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(0), Description("The top margin of the human readable text in mils")>
        Public Property TextMargin() As Double
            Get
                Return m_textmargin
            End Get
            Set(ByVal value As Double)
                Me.m_textmargin = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the property that set whether stretch the
        ''' human readable text
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(True), Description(" Stretch human readable text")>
        Public Property TextToStretch() As Boolean
            Get
                Return m_texttostretch
            End Get
            Set(ByVal value As Boolean)
                Me.m_texttostretch = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the top comment of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue("ASP.NET BARCODE CONTROL"), Description("The top comment of the control")>
        Public Property TopComment() As String
            Get
                Return m_topcomment
            End Get
            Set(ByVal value As String)
                Me.m_topcomment = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the left margin of the top comment in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(0), Description("The left margin of the top comment in mils ")>
        Public Property TopCommentLeftMargin() As Double
            Get
                Return m_topcommentleftmargin
            End Get
            Set(ByVal value As Double)
                Me.m_topcommentleftmargin = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the top margin of the top comment in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(0), Description("The top margin of the top comment in mils")>
        Public Property TopCommentTopMargin() As Double
            Get
                Return m_topcommenttopmargin
            End Get
            Set(ByVal value As Double)
                Me.m_topcommenttopmargin = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the top margin of the barcode in mil
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(200), Description("The top margin of the barcode")>
        Public Property TopMargin() As Double
            Get
                Return m_topmargin
            End Get
            Set(ByVal value As Double)
                Me.m_topmargin = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the control is visible
        ''' </summary>
        <Bindable(True), Category("Barcode"), Description("Indicates whether the control is visible")>
        Public Shadows Property Visible() As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal value As Boolean)
                ' Shadows hides Control.Visible. False stops drawing onto the control's surface
                ' but leaves the control shown and Picture still built.
                Me.m_visible = value
                Update()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the symbol width of the control
        ''' </summary>
        <Bindable(True), Category("Barcode"), DefaultValue(240), Description("The width of the control in pixel")>
        Public Shadows Property Width() As Integer
            Get
                Return symbolWidth
            End Get
            Set(ByVal value As Integer)
                ' Like Height, this sets only the width used for Picture, not the control's width.
                Me.symbolWidth = value
                Update()
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Draw the Barcode Image by using Barcode Control in WinForm
        ''' </summary>
        ''' <param name="gForm">Graphic Object of the Form and Save to file </param>
        Private Sub Draw_Barcode(ByVal gForm As Graphics)
            ' Renders in two passes on every call. The first pass draws at 96 dpi into a temporary
            ' bitmap shown on gForm. The second draws at ResolutionDPI into Picture. Both passes
            ' share one encoding.
            Dim encodebinarystr As String = ""
            Dim encodestr As String = m_text
            Dim checkstr As String = ""
            Dim pictureHeight As Integer = symbolHeight
            Dim pictureWidth As Integer = symbolWidth

            Dim rv As Rectangle = ClientRectangle

            ' The screen bitmap follows the control's client area. The Width and Height properties
            ' do not change it; they only size Picture.
            Dim bmp As New Bitmap(rv.Width, ClientRectangle.Height)
            ' Marks the screen bitmap as 96 dpi, the same figure used for every mil to pixel
            ' conversion in this pass.
            bmp.SetResolution(96, 96)

            'Declare the graphics of the bitmap for draw line, bar and text
            Dim g As Graphics = Graphics.FromImage(bmp)

            g.Clear(m_backcolor)

            ' This is the integer ratio of narrow bar pixels at ResolutionDPI to narrow bar pixels
            ' on screen, with each side rounded first. For 10 mils at 300 dpi it is Round(3.0) = 3
            ' over Round(0.96) = 1, which gives 3. Below about 5.21 mils the screen term rounds to
            ' 0; like the narrow bar drawn on screen, it is then raised to 1 px.
            scaleratio = CInt(Fix(Math.Round(m_narrowbarwidth * m_resolutiondpi / 1000) _
                / Math.Max(1, Math.Round(m_narrowbarwidth * 96 / 1000))))

            'Draw PDF417
            If m_symbology = Symbology.PDF417 Then
                'Create Encoder
                encodebinarystr = GetPDF417Str(96, encodestr)
                Dim pdf417img As New PDF417Image()

                'Initialize PDF417Image class
                InitPDF417Img(bmp, pdf417img, encodebinarystr, 96, pictureWidth, pictureHeight)

                'Draw PDF417
                pdf417img.DrawPDF417(g)
                'Draw Datamatrix
            ElseIf m_symbology = Symbology.DataMatrix Then
                'Initialize barcode encoder
                encodebinarystr = GetDataMatrixStr(encodestr)
                Dim datamatriximg As New DataMatrixImage()

                'Initialize datamatrixImage class
                InitDataMatrixImg(bmp, datamatriximg, encodebinarystr, 96, pictureWidth, pictureHeight)

                'Draw DataMatrix
                datamatriximg.DrawDataMatrix(g)
                'Draw Linear
            ElseIf CInt(m_symbology) < 20 Then
                Dim encoder As New LinearEncoder()
                encoder.narrowratio = m_ratio

                ' The check digit is optional only for Code39, Code25, I25 and Codabar. This
                ' overwrites the stored field, so AddCheckDigit reads back True afterwards for
                ' every other symbology, even if False was set.
                If m_symbology <> Symbology.Code39 _
                   AndAlso m_symbology <> Symbology.Code25 _
                   AndAlso m_symbology <> Symbology.I25 _
                   AndAlso m_symbology <> Symbology.Codabar Then
                    m_addcheckdigit = True
                End If

                Dim encodeinfo As String = Nothing
                Dim encodevalue As String = Nothing

                'Encode content
                encodebinarystr = encoder.Encoding(CInt(m_symbology), encodestr, m_addcheckdigit, checkstr, encodeinfo, encodevalue)

                Dim linearBarcode As New LinearImage()

                InitLinearImg(bmp, linearBarcode, checkstr, encodestr, encodebinarystr, 96, pictureWidth, pictureHeight)

                'Draw Linear
                linearBarcode.DrawLinear(g)
            End If

            'Dispose the graphics after drawing the image to Bitmap
            g.Dispose()
            RotateImage(bmp, m_rotation)

            'Draw the bitmap in control
            If m_visible Then
                ' The bitmap is scaled into ClientRectangle. With Visible False only this step is
                ' skipped, and Picture is still rebuilt below.
                gForm.DrawImage(bmp, ClientRectangle)
            End If
            bmp.Dispose()

            'Draw the barcode for saving in resolution 300dpi
            pictureHeight = symbolHeight * m_resolutiondpi \ 96
            ' Picture size is the Width and Height properties rescaled from 96 dpi with integer
            ' division: 150 * 300 \ 96 = 468 and 240 * 300 \ 96 = 750.
            pictureWidth = symbolWidth * m_resolutiondpi \ 96

            ' Widens Picture so a narrow bar gets at least scaleratio times its screen width. With
            ' the defaults, 240 * 300 \ 96 = 750 already beats 240 * 3 = 720, so the width stays
            ' 750.
            If pictureWidth < (symbolWidth * scaleratio) Then
                pictureWidth = symbolWidth * scaleratio
            End If

            ' A new bitmap replaces Picture on every redraw, including each paint and resize. A
            ' reference taken earlier keeps the older image.
            m_picture = New Bitmap(pictureWidth, pictureHeight)
            ' Only stamps the dpi into the bitmap. The pixel size is already scaled above, so a
            ' printer or saved file shows it at the intended physical size.
            m_picture.SetResolution(m_resolutiondpi, m_resolutiondpi)

            ' The print pass reuses encodebinarystr and checkstr from the screen pass and calls no
            ' encoder again. For PDF417 that string was built with module sizes converted at 96
            ' dpi.
            Dim newg As Graphics = Graphics.FromImage(m_picture)

            'Draw PDF417
            If m_symbology = Symbology.PDF417 Then
                Dim pdf417img As New PDF417Image()

                'Initialize PDF417Image class
                InitPDF417Img(m_picture, pdf417img, encodebinarystr, m_resolutiondpi, pictureWidth, pictureHeight)

                'Draw PDF417
                pdf417img.DrawPDF417(newg)
                'Draw Datamatrix
            ElseIf m_symbology = Symbology.DataMatrix Then
                Dim datamatriximg As New DataMatrixImage()

                'Initialize datamatrixImage class
                InitDataMatrixImg(m_picture, datamatriximg, encodebinarystr, m_resolutiondpi, pictureWidth, pictureHeight)

                datamatriximg.DrawDataMatrix(newg)
                'Draw Linear
            ElseIf CInt(m_symbology) < 20 Then
                Dim linearBarcode As New LinearImage()

                InitLinearImg(m_picture, linearBarcode, checkstr, encodestr, encodebinarystr, m_resolutiondpi, pictureWidth, pictureHeight)

                linearBarcode.DrawLinear(newg)
            End If

            newg.Dispose()
            RotateImage(m_picture, m_rotation)
        End Sub

        ''' <summary>
        ''' Turns a finished image clockwise; a 90 or 270 degree turn swaps its width and height.
        ''' </summary>
        Friend Shared Sub RotateImage(ByVal outputBitmap As Bitmap, ByVal rotation As Rotation)
            Select Case rotation
                Case MimeVex.Barcode.Rotation.Clockwise_90_Degree
                    outputBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)

                Case MimeVex.Barcode.Rotation.Clockwise_180_Degree
                    outputBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)

                Case MimeVex.Barcode.Rotation.Clockwise_270_Degree
                    outputBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
        End Sub

        ''' <summary>
        ''' Control Resize Event handle
        ''' </summary>
        ''' <param name="sender">Object sender</param>
        ''' <param name="e">empty arguments</param>
        Private Sub EaseLinear_Resize(ByVal sender As Object, ByVal e As EventArgs)
            'Declare the Graphics for Redraw Barcode
            Dim g As Graphics = Me.CreateGraphics()

            'Redraw Barcode
            Draw_Barcode(g)
        End Sub

        ''' <summary>
        ''' Get encoded data from datamatrix encoder
        ''' </summary>
        ''' <param name="str">WSTRING to enocde</param>
        ''' <returns>encoded binary bit sequence</returns>
        ''' <remarks>
        ''' Once the setting of the datamatrix is changed, the encoded result will
        ''' also change
        ''' </remarks>
        Private Function GetDataMatrixStr(ByVal str As String) As String
            Dim encoder As New DataMatrixEncoder()
            ' CInt hands over the enum's underlying value, so the numbering of DataMatrixSize and
            ' EncodationMode is what the encoder receives as an id.
            encoder.targetSizeID = CInt(m_datamatrixsize)
            encoder.m_nPreferredEncodation = CInt(m_encodationmode)
            encoder.binaryEncode = binaryEncode

            Return encoder.Encode(str)
        End Function

        ''' <summary>
        ''' Get encoded data from PDF417 encoder
        ''' </summary>
        ''' <param name="resolutiondpi">The resolution in dpi</param>
        ''' <param name="str">WSTRING to enocde</param>
        ''' <returns>encoded binary bit sequence</returns>
        ''' <remarks>
        ''' Once the setting of the PDF417 is changed, the encoded result will
        ''' also change
        ''' </remarks>
        Private Function GetPDF417Str(ByVal resolutiondpi As Integer, ByVal str As String) As String
            ' A new encoder is built on every call, so each current property value is picked up
            ' without any reset.
            Dim pdf417encoder As New PDF417Encoder()

            'Pass the setting parameters to pdf encoder
            pdf417encoder.aspectRatio = aspectratio
            pdf417encoder.codeColumns = maxcols
            pdf417encoder.codeRows = maxrows
            ' Draw_Barcode only passes 96 here. With that value, 30 mils gives CInt(2.88) = 3 px
            ' and 10 mils gives CInt(0.96) = 1 px.
            pdf417encoder.moduleheight = CInt(moduleheight * resolutiondpi / 1000)
            pdf417encoder.modulewidth = CInt(modulewidth * resolutiondpi / 1000)
            pdf417encoder.errorLevel = securitylevel
            pdf417encoder.isTruncated = truncated

            'Encode the content
            Return pdf417encoder.Encode(str)
        End Function

        ''' <summary>
        ''' Initialize datamatrixImage class
        ''' </summary>
        ''' <param name="datamatriximg">DataMatrixfImage class instance</param>
        ''' <param name="encodebinarystr">Encoded content by DataMatrixEncoder
        ''' with format "10101010101 . . ."</param>
        ''' <param name="resolutiondpi">The resolution in dpi</param>
        ''' <param name="width">The width of the bitmap</param>
        ''' <param name="height">The height of the bitmap</param>
        Private Sub InitDataMatrixImg(ByRef outputBitmap As Bitmap, ByRef datamatriximg As DataMatrixImage, ByVal encodebinarystr As String, ByVal resolutiondpi As Integer, ByVal width As Integer, ByVal height As Integer)
            ' Copies the settings into datamatriximg as pixels at resolutiondpi. It draws nothing
            ' itself.
            datamatriximg.encodebinarystr = encodebinarystr
            datamatriximg.backcolor = m_backcolor
            datamatriximg.forecolor = m_forecolor
            datamatriximg.txtFont = txtFont
            datamatriximg.topcomment = m_topcomment
            ' Integer division truncates. 23 mils gives 6 px at 300 dpi and 2 px at 96 dpi. Sizes
            ' under 11 mils give 0 at 96 dpi, and sizes under 4 mils give 0 at 300 dpi.
            datamatriximg.moduleheight = m_datamatrixmodulesize * resolutiondpi \ 1000
            datamatriximg.modulewidth = m_datamatrixmodulesize * resolutiondpi \ 1000
            ' The symbol area comes from ClientRectangle rescaled from 96 dpi. A client width of
            ' 240 gives 750 px at 300 dpi.
            datamatriximg.symbolheight = ClientRectangle.Height * resolutiondpi \ 96
            datamatriximg.symbolwidth = ClientRectangle.Width * resolutiondpi \ 96
            ' CInt rounds halves to even. 200 mils gives 60 px at 300 dpi and CInt(19.2) = 19 px
            ' at 96 dpi.
            datamatriximg.leftmargin = CInt(m_leftmargin * resolutiondpi / 1000)
            datamatriximg.topmargin = CInt(m_topmargin * resolutiondpi / 1000)
            datamatriximg.topcommentleftmargin = CInt(m_topcommentleftmargin * resolutiondpi / 1000)
            datamatriximg.topcommenttopmargin = CInt(m_topcommenttopmargin * resolutiondpi / 1000)

        End Sub

        ''' <summary>
        ''' Initialize the linear class
        ''' </summary>
        ''' <param name="b1">The EaseLinear</param>
        ''' <param name="checkStr">The check digit of the encoded </param>
        ''' <param name="str">The content be encoded in text</param>
        ''' <param name="encodebinarystr">The coder content in 1 and 0</param>
        ''' <param name="resolutiondpi">the resolution of the image</param>
        Private Sub InitLinearImg(ByRef outputBitmap As Bitmap, ByRef b1 As LinearImage, ByVal checkStr As String, ByVal str As String, ByVal encodebinarystr As String, ByVal resolutiondpi As Integer, ByVal width As Integer, ByVal height As Integer)
            b1.encodestr = str
            b1.symbolwidth = Me.ClientRectangle.Width * resolutiondpi \ 96
            b1.symbolheight = Me.ClientRectangle.Height * resolutiondpi \ 96
            b1.encodebinarystr = encodebinarystr

            ' A narrow bar never drops below 1 px. 10 mils at 96 dpi is CInt(0.96) = 1, while 3
            ' mils is CInt(0.288) = 0 and is raised to 1.
            If CInt(m_narrowbarwidth * resolutiondpi / 1000) >= 1 Then
                b1.narrowbarwidth = CInt(m_narrowbarwidth * resolutiondpi / 1000)
            Else
                b1.narrowbarwidth = 1
            End If

            ' 1000 mils gives 300 px at 300 dpi and 96 px at 96 dpi.
            b1.barheight = CInt(m_barheight * resolutiondpi / 1000)
            b1.leftmargin = CInt(m_leftmargin * resolutiondpi / 1000)
            b1.topmargin = CInt(m_topmargin * resolutiondpi / 1000)
            b1.textmargin = CInt(m_textmargin * resolutiondpi / 1000)
            b1.topcommentleftmargin = CInt(m_topcommentleftmargin * resolutiondpi / 1000)
            b1.topcommenttopmargin = CInt(m_topcommenttopmargin * resolutiondpi / 1000)
            b1.forecolor = m_forecolor
            b1.backcolor = m_backcolor
            ' Symbology and TextAlignment go over as their underlying integer values, the same as
            ' in the Encoding call.
            b1.symbology = CInt(m_symbology)
            b1.checkstr = checkStr
            b1.addcheckdigittotext = m_addcheckdigittotext
            b1.showtext = m_showtext
            b1.txtFont = txtFont
            b1.topcomment = m_topcomment
            b1.resolutiondpi = resolutiondpi
            b1.texttostretch = m_texttostretch
            b1.bearerbars = m_bearerbars
            b1.textalignment = CInt(m_textalignment)

        End Sub

        ''' <summary>
        ''' Initialize the PDF417Image class
        ''' </summary>
        ''' <param name="pdf417img">PDF417Image class instance</param>
        ''' <param name="encodebinarystr">the encoded binary string</param>
        ''' <param name="resolutiondpi">the resolution in dpi</param>
        Private Sub InitPDF417Img(ByRef outputBitmap As Bitmap, ByRef pdf417img As PDF417Image, ByVal encodebinarystr As String, ByVal resolutiondpi As Integer, ByVal width As Integer, ByVal height As Integer)
            pdf417img.encodebinarystr = encodebinarystr
            pdf417img.backcolor = m_backcolor
            pdf417img.forecolor = m_forecolor
            pdf417img.txtFont = txtFont
            pdf417img.topcomment = m_topcomment

            ' Module sizes are recomputed from mils at each resolution. At 300 dpi, 30 mils gives
            ' 9 px and 10 mils gives 3 px.
            pdf417img.moduleheight = CInt(moduleheight * resolutiondpi * 1 / 1000)
            pdf417img.modulewidth = CInt(modulewidth * resolutiondpi * 1 / 1000)
            pdf417img.symbolheight = ClientRectangle.Height * resolutiondpi \ 96
            pdf417img.symbolwidth = ClientRectangle.Width * resolutiondpi \ 96
            pdf417img.leftmargin = CInt(m_leftmargin * resolutiondpi / 1000)
            pdf417img.topmargin = CInt(m_topmargin * resolutiondpi / 1000)
            pdf417img.topcommentleftmargin = CInt(m_topcommentleftmargin * resolutiondpi / 1000)
            pdf417img.topcommenttopmargin = CInt(m_topcommenttopmargin * resolutiondpi / 1000)

        End Sub

        ''' <summary>
        ''' Overrides of the UserControl OnPaint method
        ''' </summary>
        ''' <param name="pe">Paint event arguments</param>
        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            'Initialization for the Graphics_R to draw Control
            Dim g As Graphics = pe.Graphics

            'call Draw_Barcode function for drawing Barcode Control
            Draw_Barcode(g)
        End Sub

        ''' <summary>
        ''' Shadows hides Control.Update inside this class. Each call redraws at once through
        ''' CreateGraphics instead of waiting for a paint, and it rebuilds Picture too.
        ''' </summary>
        Private Shadows Sub Update()
            'Declare the Graphics for Redraw Barcode
            Dim g As Graphics = Me.CreateGraphics()

            'Redraw Barcode
            Draw_Barcode(g)
        End Sub

    End Class
End Namespace
