' Wraps a Barcode object in an ASP.NET Image control so a page can show a barcode as an img tag
' whose src points at an image-generating URL. Most properties forward straight to the inner
' Barcode, while image width, height, bar width, image format and transparency are held on the
' control itself. At render time MakeImageUrlParams copies the web font into the barcode, hands
' the barcode and those stored settings to BarcodeWeb.MakeHttpQueryString, and URL-encodes the
' resulting pairs onto the resolved ImageUrl. Shared members and the Draw, MakeImage and SaveImage
' methods pass through to Barcode for callers that want the image without a URL.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI.Barcodes

Namespace Web.UI.Barcodes

    '''<summary> Allows you to automatically generate and display barcodes using a Web control </summary>
    <ToolboxData("<{0}:BarcodeImage runat=server></{0}:BarcodeImage>"), _
        ToolboxBitmap(GetType(WebControl), "Ico.BarcodeImage.bmp"), _
        DefaultProperty("Data"), _
CLSCompliant(False)> _
    Public Class BarcodeImage
        Inherits System.Web.UI.WebControls.Image

#Region "Private Member Variables"

        ''' <summary>
        ''' Inner barcode holding symbology, data, captions, colours and layout options; nearly
        ''' every property below reads or writes it directly, and the image query string is built
        ''' from its state at render time.
        ''' </summary>
        Private _barcode As New Barcode
        ''' <summary>
        ''' Image height sent in the URL parameters; the constructor sets it to 40.
        ''' </summary>
        Private _barcodeHeight As Integer
        ''' <summary>
        ''' Overall image width; it reaches the URL only when _barWidth is zero or less, as worked
        ''' through in MakeImageUrlParams.
        ''' </summary>
        Private _barcodeWidth As Integer
        ''' <summary>
        ''' Narrowest bar width; when positive it replaces _barcodeWidth in the URL and marks the
        ''' width as a per-bar value rather than an overall width.
        ''' </summary>
        Private _barWidth As Integer
        ''' <summary>
        ''' Image format encoded into the URL; it is kept on the control and never assigned to the
        ''' inner barcode.
        ''' </summary>
        Private _imageFormat As System.Drawing.Imaging.ImageFormat
        ''' <summary>
        ''' Transparency flag passed with the URL parameters; like _imageFormat it lives only on the
        ''' control.
        ''' </summary>
        Private _transparent As Boolean

#End Region

#Region "Public Fields"

        ''' <summary>
        ''' Holds whatever the inner barcode's BarTypeWidths returned at construction; ReadOnly
        ''' stops the field being reassigned, but the collection itself can still be edited.
        ''' </summary>
        <Description("Bar type widths collection.")> _
        Public ReadOnly BarTypeWidths As StripeTypeWidthCollection

        ''' <summary>
        ''' Same arrangement as BarTypeWidths, taken from the inner barcode's ClearAreas once in the
        ''' constructor.
        ''' </summary>
        <Description("Barcode clear areas collection.")> _
        Public ReadOnly ClearAreas As ClearAreaCollection

        ''' <summary>
        ''' Same arrangement again, for the inner barcode's SpaceTypeWidths.
        ''' </summary>
        <Description("Space type widths collection.")> _
        Public ReadOnly SpaceTypeWidths As StripeTypeWidthCollection

#End Region

#Region "Class Declaration"
        Public Sub New()
            ' Seeds the web Font from the barcode's own font and copies its colours into the base
            ' control, so the control's style and the generated image start with matching
            ' defaults.
            SetFontInfoFromFont(MyBase.Font, _barcode.Font)
            MyBase.BackColor = _barcode.BackColor
            MyBase.ForeColor = _barcode.ForeColor

            ' A relative page name; ResolveUrl in MakeImageUrlBase turns it into a path relative
            ' to this control when rendering.
            MyBase.ImageUrl = "Barcode.aspx"
            _imageFormat = Drawing.Imaging.ImageFormat.Gif
            ' Because the bar width starts at 1, the URL uses bar-width sizing by default and
            ' BarcodeWidth is ignored until BarWidth is set to zero or less.
            _barWidth = 1
            _barcodeWidth = 0
            _barcodeHeight = 40
            _transparent = False

            ' These three assignments can only happen here, since the fields are ReadOnly.
            ClearAreas = _barcode.ClearAreas
            BarTypeWidths = _barcode.BarTypeWidths
            SpaceTypeWidths = _barcode.SpaceTypeWidths
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
        End Sub
#End Region

#Region "Public Properties"

#Region "Action"

        <Description("Specifies the action to take when the barcode data is invalid."), _
            DefaultValue(InvalidDataAction.DisplayInvalid), _
        Category("Action")> _
        Public Property InvalidDataAction() As InvalidDataAction
            Get
                Return _barcode.InvalidDataAction
            End Get
            Set(ByVal Value As InvalidDataAction)
                _barcode.InvalidDataAction = Value
            End Set
        End Property

#End Region

#Region "Appearance"

        <Description("Specifies the color of the barcode bars and caption(s)."), _
            DefaultValue("Black"), _
        Category("Appearance")> _
        Public Overrides Property ForeColor() As Color
            Get
                Return _barcode.ForeColor
            End Get
            Set(ByVal Value As Color)
                ' Written to both the base control and the inner barcode so the rendered style
                ' attribute and the generated image use the same colour; the getter reads back
                ' from the inner barcode.
                MyBase.ForeColor = Value
                _barcode.ForeColor = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the background color of the barcode image."), _
            DefaultValue("White"), _
        Category("Appearance")> _
        Public Overrides Property BackColor() As Color
            Get
                Return _barcode.BackColor
            End Get
            Set(ByVal Value As Color)
                ' Kept in step in both places for the same reason as ForeColor.
                MyBase.BackColor = Value
                _barcode.BackColor = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Read-only because callers edit the returned base FontInfo in place; the inner barcode's
        ''' font is only rebuilt from it inside MakeImageUrlParams, so font edits take effect when
        ''' the URL is next built.
        ''' </summary>
        <Description("Specifies the font to use to draw the barcode caption."), _
            DefaultValue("Arial, 9pt"), _
            Browsable(True), _
            Category("Appearance")> _
        Public Overrides ReadOnly Property Font() As System.Web.UI.WebControls.FontInfo
            Get
                Return MyBase.Font
            End Get
        End Property

        ''' <summary>
        ''' Stored only on this control and read by MakeImageUrlParams; it has no effect on the URL
        ''' while BarWidth is positive.
        ''' </summary>
        <Description("Specifies the width of the barcode image."), _
        Category("Appearance")> _
        Public Property BarcodeWidth() As Integer
            Get
                Return _barcodeWidth
            End Get
            Set(ByVal Value As Integer)
                _barcodeWidth = Value
            End Set
        End Property

        <Description("Specifies the height of the barcode image."), _
        Category("Appearance")> _
        Public Property BarcodeHeight() As Integer
            Get
                Return _barcodeHeight
            End Get
            Set(ByVal Value As Integer)
                _barcodeHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' A positive value overrides BarcodeWidth and sends the width as a bar width; zero or a
        ''' negative value makes the URL fall back to BarcodeWidth.
        ''' </summary>
        <Description("Specifies the width of the narrowest bar."), _
        Category("Appearance"), Browsable(True)> _
        Public Property BarWidth() As Int32
            Get
                Return _barWidth
            End Get
            Set(ByVal Value As Int32)
                _barWidth = Value
            End Set
        End Property

        ''' <summary>
        ''' From here on most properties keep no copy on the control: they forward to the inner
        ''' barcode and then call OnPropertyChanged, so the barcode object is the single place their
        ''' values live.
        ''' </summary>
        <Description("Specifies whether to ensure the bars/spaces of the same width are all rendered with the same number of pixels."), _
            DefaultValue(True), _
        Category("Barcode")> _
        Public Property PixelAligned() As Boolean
            Get
                Return _barcode.PixelAligned
            End Get
            Set(ByVal Value As Boolean)
                _barcode.PixelAligned = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies whether to adjust proportionally the barcode height when the barcode width is changed due to pixel alignment."), _
            DefaultValue(False), _
        Category("Appearance")> _
        Public Property RetainAspectRatio() As Boolean
            Get
                Return _barcode.RetainAspectRatio
            End Get
            Set(ByVal Value As Boolean)
                _barcode.RetainAspectRatio = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the orientation of the barcode image."), _
            DefaultValue(BarcodeOrientation.BottomFacing), _
        Category("Appearance")> _
            Public Property Orientation() As BarcodeOrientation
            Get
                Return _barcode.Orientation
            End Get
            Set(ByVal Value As BarcodeOrientation)
                _barcode.Orientation = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the position of the barcode caption."), _
            DefaultValue(BarcodeTextPosition.Below), _
        Category("Appearance")> _
        Public Property TextPosition() As BarcodeTextPosition
            Get
                Return _barcode.TextPosition
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                _barcode.TextPosition = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the position of the add-on barcode caption."), _
            DefaultValue(BarcodeTextPosition.Above), _
        Category("Appearance")> _
        Public Property AddOnTextPosition() As BarcodeTextPosition
            Get
                Return _barcode.AddOnTextPosition
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                _barcode.AddOnTextPosition = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies whether to use a ""*"" to start and end the caption of a Code 39 barcode."), _
            DefaultValue(True), _
        Category("Appearance")> _
            Public Property ShowCode39StartStop() As Boolean
            Get
                Return _barcode.ShowCode39StartStop
            End Get
            Set(ByVal Value As Boolean)
                _barcode.ShowCode39StartStop = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies whether to use a smaller font to draw the first and last characters of a UPC barcode caption."), _
            DefaultValue(True), _
        Category("Appearance")> _
            Public Property UpcSmallFont() As Boolean
            Get
                Return _barcode.UpcSmallFont
            End Get
            Set(ByVal Value As Boolean)
                _barcode.UpcSmallFont = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies whether to stretch the barcode caption to fit the full width of the barcode."), _
            DefaultValue(True), _
        Category("Appearance")> _
        Public Property StretchText() As Boolean
            Get
                Return _barcode.StretchText
            End Get
            Set(ByVal Value As Boolean)
                _barcode.StretchText = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies whether to use a single bar length to draw both the long and short bars."), _
            DefaultValue(False), _
        Category("Appearance")> _
        Public Property UniBarHeight() As Boolean
            Get
                Return _barcode.UniBarHeight
            End Get
            Set(ByVal Value As Boolean)
                _barcode.UniBarHeight = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Used only when building the URL; MakeImage and SaveImage take their own format argument
        ''' and do not read this value.
        ''' </summary>
        <Description("Specifies the image format the barcode is to be generated in."), _
            Category("Appearance")> _
        Public Property ImageFormat() As System.Drawing.Imaging.ImageFormat
            Get
                Return _imageFormat
            End Get
            Set(ByVal Value As System.Drawing.Imaging.ImageFormat)
                _imageFormat = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Like ImageFormat, this affects the URL parameters only, not direct calls to MakeImage,
        ''' SaveImage or Draw.
        ''' </summary>
        <Description("Specifies the barcode image generated should be transparent."), _
        Category("Appearance")> _
        Public Property Transparent() As Boolean
            Get
                Return _transparent
            End Get
            Set(ByVal Value As Boolean)
                _transparent = Value

                OnPropertyChanged()
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
            Description("Specifies by how much to adjust the top caption lower."), _
        Category("Appearance"), _
        Browsable(False)> _
        Public Property LowerTopTextBy() As Single
            Get
                Return _barcode.LowerTopTextBy
            End Get
            Set(ByVal Value As Single)
                _barcode.LowerTopTextBy = Value
            End Set
        End Property

        <Description("Specifies by how much to adjust the bottom caption higher."), _
        Category("Appearance"), _
        Browsable(False), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Public Property RaiseBottomTextBy() As Single
            Get
                Return _barcode.RaiseBottomTextBy
            End Get
            Set(ByVal Value As Single)
                _barcode.RaiseBottomTextBy = Value
            End Set
        End Property

#End Region

#Region "Barcode"

        <Description("Specifies the barcode type/symbology."), _
            DefaultValue(BarcodeType.Code39), _
        Category("Barcode"), _
        RefreshProperties(RefreshProperties.All)> _
        Public Property BarcodeType() As BarcodeType
            Get
                Return _barcode.BarcodeType
            End Get
            Set(ByVal Value As BarcodeType)
                _barcode.BarcodeType = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' DesignerSerializationVisibility.Hidden keeps the designer from writing this value into
        ''' page markup, so it has to be set in code.
        ''' </summary>
        <Description("Specifies the inter-character spacing that appies to certain barcode types."), _
            Browsable(False), _
        Category("Barcode"), _
            EditorBrowsable(EditorBrowsableState.Never), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property InterCharSpace() As Int32
            Get
                Return _barcode.InterCharSpace
            End Get
            Set(ByVal Value As Int32)
                _barcode.InterCharSpace = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Read from the inner barcode on every access, so it follows the current barcode type and
        ''' data.
        ''' </summary>
        <Category("Barcode"), _
            Description("Indicates the number of modules making up the barcode, a module being the thinnest bar or space width.")> _
        Public ReadOnly Property ModuleCount() As Integer
            Get
                Return _barcode.ModuleCount
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
        Category("Barcode"), _
        Browsable(False), _
            Description("Indicates whether the trial period has expired.")> _
        Public ReadOnly Property TrialExpired() As Boolean
            Get
                Return _barcode.TrialExpired
            End Get
        End Property

#End Region

#Region "Data"

        <Description("Specifies the barcode caption"), _
            Bindable(True), _
        Category("Data")> _
        Public Property Caption() As String
            Get
                Return _barcode.Caption
            End Get
            Set(ByVal Value As String)
                _barcode.Caption = Value

                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Stored only in the inner barcode, not in the control's ViewState, and picked up by the
        ''' image URL when it is next built.
        ''' </summary>
        <Description("Specifies the barcode data."), _
            RefreshProperties(RefreshProperties.All), _
            Bindable(True), _
        Category("Data")> _
        Public Property Data() As String
            Get
                Return _barcode.Data
            End Get
            Set(ByVal Value As String)
                _barcode.Data = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the add-on barcode caption"), _
            Category("Data"), _
        Bindable(True)> _
        Public Property AddOnCaption() As String
            Get
                Return _barcode.AddOnCaption
            End Get
            Set(ByVal Value As String)
                _barcode.AddOnCaption = Value

                OnPropertyChanged()
            End Set
        End Property

        <Description("Specifies the add-on barcode data."), _
            RefreshProperties(RefreshProperties.All), _
            Bindable(True), _
        Category("Data")> _
        Public Property AddOnData() As String
            Get
                Return _barcode.AddOnData
            End Get
            Set(ByVal Value As String)
                _barcode.AddOnData = Value

                OnPropertyChanged()
            End Set
        End Property

#End Region

#Region "Read-only"

        <Description("Indicates whether the barcode add-on data is valid."), _
        Category("Data"), _
        Browsable(False)> _
        Public ReadOnly Property AddOnDataInvalid() As Boolean
            Get
                Return _barcode.AddOnDataInvalid
            End Get
        End Property

        ''' <summary>
        ''' The read-only members in this region are fetched from the inner barcode on each access;
        ''' nothing is cached on the control.
        ''' </summary>
        <Description("Indicates whether the barcode data is valid."), _
        Category("Data"), _
            Browsable(True)> _
        Public ReadOnly Property DataInvalid() As Boolean
            Get
                Return _barcode.DataInvalid
            End Get
        End Property

        <Description("Indicates the default barcode caption."), _
        Category("Data"), _
        Browsable(False)> _
        Public ReadOnly Property DefaultCaption() As String
            Get
                Return _barcode.DefaultCaption
            End Get
        End Property

        <Description("Indicates the complete barcode data including any check character(s)."), _
        Category("Data"), _
        Browsable(False)> _
        Public ReadOnly Property FullData() As String
            Get
                Return _barcode.FullData
            End Get
        End Property

        <Description("Indicates the check character(s) of the barcode data."), _
        Category("Data")> _
        Public ReadOnly Property CheckChars() As String
            Get
                Return _barcode.CheckChars
            End Get
        End Property

        <Description("Indicates the actual data corresponding to the barcode image."), _
        Category("Data"), _
        Browsable(False)> _
        Public ReadOnly Property ActualData() As String
            Get
                Return _barcode.ActualData
            End Get
        End Property

        <Description("Indicates the actual add-on barcode data corresponding to the add-on barcode image."), _
        Category("Data"), _
        Browsable(False)> _
        Public ReadOnly Property ActualAddOnData() As String
            Get
                Return _barcode.ActualAddOnData
            End Get
        End Property

#End Region

#Region "Layout"

        <Description("Indicates the actual rectangle occupied by the entire barcode."), _
        Category("Layout"), _
        Browsable(False)> _
        Public ReadOnly Property ActualRectangle() As RectangleF
            Get
                Return _barcode.ActualRectangle
            End Get
        End Property

        <Description("Indicates the actual rectangle occupied by the main barcode."), _
        Category("Layout"), _
        Browsable(False)> _
        Public ReadOnly Property ActualMainRectangle() As RectangleF
            Get
                Return _barcode.ActualMainRectangle
            End Get
        End Property

        <Description("Indicates the actual rectangle occupied by the add-on barcode."), _
        Category("Layout"), _
        Browsable(False)> _
        Public ReadOnly Property ActualAddOnRectangle() As RectangleF
            Get
                Return _barcode.ActualAddOnRectangle
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Forwards explicit arguments to the inner barcode, so the control's stored format, sizes,
        ''' bar width and transparency are not consulted; isBarWidth says whether barcodeWidth is a
        ''' per-bar width or an overall width, the same distinction MakeImageUrlParams draws.
        ''' </summary>
        <Description("Generates a barcode image and writes it to an output stream.")> _
        Public Sub MakeImage(ByVal imageType As Drawing.Imaging.ImageFormat, _
                                    ByVal barcodeWidth As Integer, _
                                    ByVal barcodeHeight As Integer, _
                                    ByVal isBarWidth As Boolean, _
                                    ByVal transparent As Boolean, _
                                    ByVal textOnly As String, _
                                    ByVal os As System.IO.Stream)
            _barcode.MakeImage(imageType, barcodeWidth, barcodeHeight, isBarWidth, transparent, textOnly, os)
        End Sub

        ''' <summary>
        ''' Same argument handling as MakeImage, writing to a file path instead of a stream.
        ''' </summary>
        <Description("Generates a barcode image and saves it to a file.")> _
        Public Sub SaveImage(ByVal imageType As Drawing.Imaging.ImageFormat, _
                                    ByVal barcodeWidth As Integer, _
                                    ByVal barcodeHeight As Integer, _
                                    ByVal isBarWidth As Boolean, _
                                    ByVal transparent As Boolean, _
                                    ByVal textOnly As String, _
                                    ByVal pathFile As String)
            _barcode.SaveImage(imageType, barcodeWidth, barcodeHeight, isBarWidth, transparent, textOnly, pathFile)
        End Sub

        ''' <summary>
        ''' Returns the inner object itself, so changes made through it skip the setters on this
        ''' control, including their OnPropertyChanged calls.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Barcode() As Barcode
            Get
                Return _barcode
            End Get
        End Property

#End Region

#Region " Internal "

        Private Sub OnPropertyChanged()
        End Sub

        ''' <summary>
        ''' Copies a System.Drawing font into a web FontInfo. Overline is cleared because
        ''' System.Drawing fonts have no overline style, and the size is stored as a point unit, so
        ''' a 9-point font becomes a FontUnit of 9pt.
        ''' </summary>
        Private Shared Sub SetFontInfoFromFont(ByVal fontInfo As FontInfo, _
                                                    ByVal font As Font)
            fontInfo.Name = font.Name
            fontInfo.Overline = False
            fontInfo.Underline = font.Underline
            fontInfo.Italic = font.Italic
            fontInfo.Bold = font.Bold
            fontInfo.Strikeout = font.Strikeout
            fontInfo.Size = New FontUnit(New Unit(font.SizeInPoints, UnitType.Point))
        End Sub

        ''' <summary>
        ''' Rebuilds a System.Drawing font from the web FontInfo for the image generator, the
        ''' reverse of SetFontInfoFromFont.
        ''' </summary>
        Private Shared Function FontFromFontInfo(ByVal fontInfo As FontInfo, _
                                                  ByVal defaultSizeInPoints As Single) As Font
            Dim fontUnit As FontUnit = fontInfo.Size
            Dim sizePt As Single = defaultSizeInPoints
            ' The size is used only when it is an explicit point unit: 12pt gives 12, while 16px,
            ' 120%, a named size such as Large, or an unset size all give defaultSizeInPoints,
            ' which MakeImageUrlParams passes as 9.
            If fontUnit.Unit.Type = UnitType.Point AndAlso fontUnit.Type = FontSize.AsUnit Then
                sizePt = CSng(fontUnit.Unit.Value)
            End If

            ' Each of bold, italic, underline and strikeout adds its own FontStyle bit, so bold
            ' plus italic yields Bold Or Italic.
            Dim fontStyle As FontStyle = FontStyle.Regular
            If fontInfo.Bold Then fontStyle = (fontStyle Or FontStyle.Bold)
            If fontInfo.Italic Then fontStyle = (fontStyle Or FontStyle.Italic)
            If fontInfo.Underline Then fontStyle = (fontStyle Or FontStyle.Underline)
            If fontInfo.Strikeout Then fontStyle = (fontStyle Or FontStyle.Strikeout)

            If fontStyle = 0 Then fontStyle = FontStyle.Regular

            Return New Font(fontInfo.Name, sizePt, fontStyle, GraphicsUnit.Point)
        End Function

#End Region

#Region " Shared Methods Accessor "

        ''' <summary>
        ''' Shared pass-throughs to the Barcode type, reachable without creating a control.
        ''' </summary>
        <Description("Converts an image format to a MIME type.")> _
        Shadows Shared Function ImageFormatToMimeType(ByVal format As System.Drawing.Imaging.ImageFormat) As String
            Return Barcode.ImageFormatToMimeType(format)
        End Function

        <Description("Do special processing."), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Shadows Shared Function SpecialProcess(ByVal special As String) As String
            Return Barcode.SpecialProcess(special)
        End Function

        <Description("Sets the copyright text."), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Shadows Shared Sub SetCopyrightText(ByVal text As String)
            Barcode.SetCopyrightText(text)
        End Sub

#End Region

#Region " Public Methods "

#Region "GDI Community Edition Mapping"

#Region "Barcode Characteristics"

#Region "Maping"

        ''' <summary>
        ''' These lookups depend only on the type argument, not on any control instance or its
        ''' current settings.
        ''' </summary>
        <Description("Gets the barcode characteristics given a barcode type.")> _
        Shared Function GetBarcodeCharacteristics(ByVal barcodeType As BarcodeType) As BarcodeCharacteristics
            Return Barcode.GetBarcodeCharacteristics(barcodeType)
        End Function

        <Description("Gets the default draw flags given a barcode type.")> _
        Shared Function GetBarcodeDefaultDrawFlags(ByVal barcodeType As BarcodeType) As BarcodeDrawFlags
            Return Barcode.GetBarcodeDefaultDrawFlags(barcodeType)
        End Function

        <Description("Gets the default draw flags mask given a barcode type.")> _
        Shared Function GetBarcodeDrawFlagsMask(ByVal barcodeType As BarcodeType) As BarcodeDrawFlags
            Return Barcode.GetBarcodeDrawFlagsMask(barcodeType)
        End Function

        <Description("Returns an enumerator to enumerate the supported barcode types/symbologies.")> _
        Shared Function EnumerateBarcodeTypes() As BarcodeTypeEnumerator
            Return Barcode.EnumerateBarcodeTypes()
        End Function

#End Region

#Region "Non-mapping"

#Region "Barcode Characteristics"

        ''' <summary>
        ''' Overridable, unlike its neighbours, so a derived control can report different flags; the
        ''' base implementation reads the inner barcode.
        ''' </summary>
        <Description("Indicates the draw flags corresponding to the current values of the barcode properties."), _
        Category("Appearance"), _
            Browsable(False)> _
        Public Overridable ReadOnly Property DrawFlagsFromProperties() As BarcodeDrawFlags
            Get
                Return _barcode.DrawFlagsFromProperties
            End Get
        End Property

        <Description("Indicates the default draw flags mask."), _
        Category("Appearance"), _
        Browsable(False)> _
        Public ReadOnly Property DrawFlagsMask() As BarcodeDrawFlags
            Get
                Return _barcode.DrawFlagsMask
            End Get
        End Property

        <Description("Indicates the default draw flags."), _
        Category("Appearance"), _
            Browsable(False)> _
        Public ReadOnly Property DefaultDrawFlags() As BarcodeDrawFlags
            Get
                Return _barcode.DefaultDrawFlags
            End Get
        End Property

        <Description("Indicates the barcode characteristics."), _
        Category("Barcode"), _
        Browsable(False)> _
        Public ReadOnly Property Characteristics() As BarcodeCharacteristics
            Get
                Return _barcode.Characteristics
            End Get
        End Property

#End Region

#Region "Data Management"

        ''' <summary>
        ''' Char-array counterparts of the string properties, all read from the inner barcode.
        ''' </summary>
        <Description("Gets the barcode data.")> _
        Function GetData() As Char()
            Return _barcode.GetData()
        End Function

        <Description("Gets the full barcode data including any check character(s).")> _
        Function GetFullData() As Char()
            Return _barcode.GetFullData()
        End Function

        <Description("Gets the check character(s) of the barcode data.")> _
        Function GetCheckChars() As Char()
            Return _barcode.GetCheckChars()
        End Function

        <Description("Gets the barcode caption")> _
        Function GetCaption() As Char()
            Return _barcode.GetCaption()
        End Function

        <Description("Gets the add-on barcode data.")> _
        Function GetAddOnData() As Char()
            Return _barcode.GetAddOnData()
        End Function

        <Description("Gets the add-on barcode caption")> _
         Function GetAddOnCaption() As Char()
            Return _barcode.GetAddOnCaption()
        End Function

        <Description("Gets the default barcode caption.")> _
        Function GetDefaultCaption() As Char()
            Return _barcode.GetDefaultCaption()
        End Function

        ''' <summary>
        ''' Changes made by these setters reach the image URL only when it is next built, since
        ''' MakeImageUrlParams reads the barcode at render time.
        ''' </summary>
        <Description("Sets the barcode data.")> _
        Sub SetData(ByVal data As Char())
            _barcode.SetData(data)

            OnPropertyChanged()
        End Sub

        <Description("Sets the add-on barcode data.")> _
        Sub SetAddOnData(ByVal data As Char())
            _barcode.SetAddOnData(data)

            OnPropertyChanged()
        End Sub

        <Description("Sets the barcode caption")> _
        Sub SetCaption(ByVal caption As Char())
            _barcode.SetCaption(caption)

            OnPropertyChanged()
        End Sub

        <Description("Sets the add-on barcode caption")> _
        Sub SetAddOnCaption(ByVal caption As Char())
            _barcode.SetAddOnCaption(caption)

            OnPropertyChanged()
        End Sub

        ''' <summary>
        ''' The reverse of DrawFlagsFromProperties: the inner barcode sets its own properties from
        ''' the flag set.
        ''' </summary>
        <Description("Sets the barcode properties based on the given draw flags.")> _
        Sub SetPropertiesFromDrawFlags(ByVal flags As BarcodeDrawFlags)
            _barcode.SetPropertiesFromDrawFlags(flags)

            OnPropertyChanged()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultAddOnData()
            _barcode.UseDefaultAddOnData()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultData()
            _barcode.UseDefaultData()
        End Sub

#End Region

#Region "Data extraction"

        <Description("Gets the actual data corresponding to the barcode image.")> _
        Function GetActualData() As Char()
            Return _barcode.GetActualData()
        End Function

        <Description("Gets the actual add-on barcode data corresponding to the add-on barcode image.")> _
        Function GetActualAddOnData() As Char()
            Return _barcode.GetActualAddOnData()
        End Function

#End Region

#Region "Thread Safe Drawing"

        <Description("Returns an enumerator to enumerate the bars in the barcode image.")> _
        Function EnumerateBars(ByVal moduleWidth As Integer) As BarEnumerator
            Return _barcode.EnumerateBars(moduleWidth)
        End Function

        ''' <summary>
        ''' The Draw overloads render onto a caller-supplied Graphics without going through the URL,
        ''' so ImageFormat, BarcodeWidth, BarcodeHeight and Transparent play no part; the widest
        ''' overload also takes explicit orientation, font and colours.
        ''' </summary>
        <Description("Draws the barcode to a Graphics object.")> _
        Overloads Sub Draw(ByVal g As System.Drawing.Graphics, ByVal rect As System.Drawing.RectangleF, _
                         ByVal extraFlags As BarcodeDrawFlags, ByVal textOnlyString As String)
            _barcode.Draw(g, rect, extraFlags, textOnlyString)
        End Sub

        <Description("Draws the barcode to a Graphics object.")> _
        Overloads Sub Draw(ByVal g As System.Drawing.Graphics, ByVal rect As System.Drawing.RectangleF, _
            ByVal unit As System.Drawing.GraphicsUnit, ByVal scale As Single, ByVal extraFlags As BarcodeDrawFlags, ByVal textOnlyString As String)
            _barcode.Draw(g, rect, unit, scale, extraFlags, textOnlyString)
        End Sub

        <Description("Draws the barcode to a Graphics object.")> _
        Overloads Sub Draw(ByVal g As System.Drawing.Graphics, _
                         ByVal rect As System.Drawing.RectangleF, _
                         ByVal unit As System.Drawing.GraphicsUnit, _
                         ByVal scale As Single, _
                         ByVal orientation As BarcodeOrientation, _
                         ByVal font As System.Drawing.Font, _
                         ByVal clrFore As System.Drawing.Color, _
                         ByVal clrBack As System.Drawing.Color, _
                         ByVal flags As BarcodeDrawFlags, _
                         ByVal textOnlyString As String)
            _barcode.Draw(g, rect, unit, scale, orientation, font, clrFore, clrBack, flags, textOnlyString)
        End Sub

#End Region

#End Region

#End Region

#Region "ASP.NET Specific addition"

        ''' <summary>
        ''' Replaces the base image rendering with a hand-built img tag: only style, width, height,
        ''' alt, align and the generated src are added here, and no other WebControl attributes are
        ''' written by this method.
        ''' </summary>
        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
            Dim style As CssStyleCollection = MyBase.Style
            ' Skipped when the style collection is empty so no empty style attribute is written;
            ' the value is HTML-encoded.
            If style IsNot Nothing AndAlso style.Count <> 0 Then

                output.AddAttribute(HtmlTextWriterAttribute.Style, style.ToString, True)
            End If

            ' Unit.Empty means the size was never set, so width and height attributes appear only
            ' when given.
            If (Width <> Unit.Empty) Then
                output.AddAttribute(HtmlTextWriterAttribute.Width, Width.ToString(), False)
            End If
            If (Height <> Unit.Empty) Then
                output.AddAttribute(HtmlTextWriterAttribute.Height, Height.ToString(), False)
            End If
            ' Alt is written only when non-empty and is HTML-encoded because it is free text.
            If Not AlternateText Is Nothing AndAlso Not AlternateText = String.Empty Then
                output.AddAttribute(HtmlTextWriterAttribute.Alt, AlternateText, True)
            End If
            ' Comparing an enum with Nothing tests against its zero value, ImageAlign.NotSet, so
            ' align is written only for an explicit alignment.
            If Not ImageAlign = Nothing Then
                output.AddAttribute(HtmlTextWriterAttribute.Align, ImageAlign.ToString)
            End If

            ' The src is computed at render time, so it reflects property values as they stand
            ' then, including the current font.
            output.AddAttribute(HtmlTextWriterAttribute.Src, MakeFullImageUrl, False)
            output.RenderBeginTag(HtmlTextWriterTag.Img)
            output.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Joins the resolved base URL and the parameter string with a question mark, for example
        ''' base Barcode.aspx and params a=1&amp;b=2 give Barcode.aspx?a=1&amp;b=2; with no
        ''' parameters the bare base is returned with no trailing question mark.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function MakeFullImageUrl() As String
            Dim sResult As String = MakeImageUrlBase()

            Dim sParam As String = MakeImageUrlParams()
            If Not sParam = "" Then sResult += ("?" + sParam)

            Return sResult
        End Function

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function MakeImageUrlBase() As String
            ' ResolveUrl maps ImageUrl, whether app-relative with ~ or relative like the default
            ' Barcode.aspx, to a path the browser can request from this control's location.
            Return ResolveUrl(ImageUrl)
        End Function

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function MakeImageUrlParams() As String
            Dim barcodeWidth As Integer = Me.BarcodeWidth
            Dim barcodeHeight As Integer = Me.BarcodeHeight
            Dim isBarWidth As Boolean = False

            ' A positive bar width takes priority: with the constructor defaults (BarWidth 1,
            ' BarcodeWidth 0) the URL gets width 1 with isBarWidth True, and BarcodeWidth is
            ' ignored.
            If (Me._barWidth > 0) Then
                barcodeWidth = Me._barWidth
                isBarWidth = True
            End If
            ' Matters only when bar width is zero or less: BarWidth 0 with BarcodeWidth 300 sends
            ' 300 as an overall width, while both at zero send 1.
            If (barcodeWidth <= 0) Then
                barcodeWidth = 1
            End If
            ' Rebuilds the inner barcode's font from the web Font on every call, defaulting to 9
            ' points when the size is not in points; building the URL therefore changes the
            ' barcode object as a side effect.
            _barcode.Font = FontFromFontInfo(MyBase.Font, 9)

            ' The name/value pairs come from BarcodeWeb, built from the inner barcode together
            ' with the control-held format, sizes, bar-width flag and transparency.
            Dim nvc As Collections.Specialized.NameValueCollection = BarcodeWeb.MakeHttpQueryString(_barcode, _imageFormat, _
                barcodeWidth, barcodeHeight, isBarWidth, _transparent, Nothing)

            Dim sb As New System.Text.StringBuilder()
            ' Pairs are joined with & in collection order; only values are URL-encoded, keys go in
            ' as they are, so a value A B&C becomes A+B%26C. A key with several values yields them
            ' comma-separated from Get.
            For i As Int32 = 0 To nvc.Count - 1
                If (i <> 0) Then sb.Append("&")
                sb.Append(nvc.GetKey(i))
                sb.Append("=")
                sb.Append(System.Web.HttpUtility.UrlEncode(nvc.Get(i)))
            Next

            Return sb.ToString()
        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
