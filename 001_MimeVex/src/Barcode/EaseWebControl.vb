' Renders a barcode as one HTML img tag whose source is ImageService.axd, with every barcode
' setting packed into the query string, so the picture itself comes from whatever serves that
' path. The properties only store values in private fields, with no checks, and nothing is
' computed until Render runs. Render converts each length kept in mils (thousandths of an inch) to
' whole pixels at 96 dpi, raises some of them to a minimum, escapes the text to encode, and writes
' the tag. Settings for linear symbols, PDF417 and Data Matrix are all sent on every request,
' whichever symbology is selected.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI
Imports MimeVex.Web.UI.BusyBox
Imports MimeVex.Barcode

Namespace Barcode


''' <summary>
''' The toolbox bitmap is looked up as a resource named Ico.EaseWebControl.bmp, resolved against the
''' MimeVex.Web.UI.WebControl type.
''' </summary>
<DefaultProperty("Text"), _
 ToolboxData("<{0}:EaseWebControl runat=server></{0}:EaseWebControl>"), _
 ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.EaseWebControl.bmp")> _
Public Class EaseWebControl
    Inherits System.Web.UI.WebControls.WebControl


#Region " Declarations "
    ''' <summary>
    ''' Backing fields for the properties below; every Double length here is in mils and becomes
    ''' pixels only inside Render, so the stored values stay in mils.
    ''' </summary>
    Private _symbology As Symbology = CType(Symbology.Code39, Symbology) ' BC_ENCODE_39
    Private text As String = "1234567890" ' TextToEncode
    Private _topcomment As String = "ASP.NET BARCODE CONTROL" ' TopComment
    Private _rotation As Rotation = Rotation.Clockwise_Zero_Degree ' Rotation of the image
    ''' <summary>
    ''' With the default of 200 mils, Render sends 200 * 96 / 1000 = 19.2, rounded to 19 px.
    ''' </summary>
    Private _leftmargin As Double = 200 'use mils
    Private _topmargin As Double = 200 'use mils
    Private _forecolor As Color = Color.Black
    Private _backcolor As Color = Color.White
    Private txtFont As System.Drawing.Font = New System.Drawing.Font("Times New Roman", 10)
    Private _topcommentleftmargin As Double = 0 ' Left margin of the top comment
    Private _topcommenttopmargin As Double = 0 'in mils
    Private imageformat As ImageType = ImageType.Jpeg
    Private _textmargin As Double = 0
    Private _showtext As Boolean = True
    Private _addcheckdigit As Boolean = True
    ''' <summary>
    ''' Sent to the handler as it stands, with no conversion to pixels.
    ''' </summary>
    Private _ratio As Integer = 3 'ratio of width bar to narrow bar
    Private _addcheckdigittotext As Boolean = True
    Private _bearerbars As Boolean = False
    Private _texttostretch As Boolean = True
    Private _narrowbarwidth As Double = 10 ' in mils
    ''' <summary>
    ''' With the default of 1000 mils, Render sends 96 px.
    ''' </summary>
    Private _barheight As Double = 1000 ' in mils
    Private _textalignment As TextAlignment = CType(TextAlignment.Align_Center, TextAlignment)
    ''' <summary>
    ''' The aspect ratio, row and column limits and security level are sent unconverted.
    ''' </summary>
    Private aspectratio As Double = 1 ' The ratio of the overall height to width. 
    Private modulewidth As Double = 10 ' By default: 10 mils
    Private moduleheight As Double = 30 ' By default: 30 mils
    Private maxcols As Integer = 0
    Private maxrows As Integer = 0
    Private securitylevel As Integer = 9
    Private truncated As Boolean = False
    Private _encodationmode As EncodationMode = CType(EncodationMode.E_AUTO, EncodationMode)
    Private _datamatrixsize As DataMatrixSize = CType(DataMatrixSize.SIZE_AUTO, DataMatrixSize)
    ''' <summary>
    ''' With the default of 23 mils, Render sends 23 * 96 / 1000 = 2.208, rounded to 2 px.
    ''' </summary>
    Private _datamatrixmodulesize As Integer = 23
#End Region

    ''' <summary>
    ''' Only the numeric part of these sizes reaches the query string through Unit.Value, so the
    ''' unit is dropped: a Width of "50%" would be sent as 50.
    ''' </summary>
    Public Sub New()
        Width = New Unit("240px")
        Height = New Unit("150px")
    End Sub

#Region " Public Properties "
    <Category("Barcode"), _
     DefaultValue(True), _
     Bindable(True), _
     Description("True if including the check digit ")> _
    Public Property AddCheckDigit() As Boolean
        Get
            Return Me._addcheckdigit
        End Get
        Set(ByVal Value As Boolean)
            Me._addcheckdigit = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(True), _
     Bindable(True), _
     Description("True if showing check digit in the human readable text")> _
    Public Property AddCheckDigitToText() As Boolean
        Get
            Return Me._addcheckdigittotext
        End Get
        Set(ByVal Value As Boolean)
            Me._addcheckdigittotext = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the WebControl colour; because Render writes only the img tag, the base style is
    ''' never emitted and this value reaches the image only as the backcolor parameter.
    ''' </summary>
    <Category("Barcode"), _
     Bindable(True), _
     Description("The back color of the control")> _
    Public Shadows Property BackColor() As Color
        Get
            Return Me._backcolor
        End Get
        Set(ByVal Value As Color)
            Me._backcolor = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(1000), _
     Bindable(True), _
     Description("The height of the bar")> _
    Public Property BarHeight() As Double
        Get
            Return Me._barheight
        End Get
        Set(ByVal Value As Double)
            Me._barheight = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(False), _
     Bindable(True), _
     Description("Bearer Bars ")> _
    Public Property BearerBars() As Boolean
        Get
            Return Me._bearerbars
        End Get
        Set(ByVal Value As Boolean)
            Me._bearerbars = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(23), _
     Bindable(True), _
     Description("The size of the datamatrix module")> _
    Public Property DataMatrixModuleSize() As Integer
        Get
            Return Me._datamatrixmodulesize
        End Get
        Set(ByVal Value As Integer)
            Me._datamatrixmodulesize = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("The prefer encode format of the datamatrix")> _
    Public Property DataMatrixSize() As DataMatrixSize
        Get
            Return CType(Me._datamatrixsize, DataMatrixSize)
        End Get
        Set(ByVal Value As DataMatrixSize)
            Me._datamatrixsize = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("The encodation mode of the datamatrix")> _
    Public Property EncodationMode() As EncodationMode
        Get
            Return CType(Me._encodationmode, EncodationMode)
        End Get
        Set(ByVal Value As EncodationMode)
            Me._encodationmode = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows WebControl.Font with a System.Drawing.Font; only its Name and Size are sent, and a
    ''' Nothing font makes Render throw.
    ''' </summary>
    <Category("Barcode"), _
     Bindable(True), _
     Description("The font for the text in the control")> _
    Public Shadows Property Font() As System.Drawing.Font
        Get
            Return Me.txtFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Me.txtFont = Value
        End Set
    End Property

    <Category("Barcode"), _
     Bindable(True), _
     Description("The fore color of the control")> _
    Public Shadows Property ForeColor() As Color
        Get
            Return Me._forecolor
        End Get
        Set(ByVal Value As Color)
            Me._forecolor = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other enum settings, this one is sent by name rather than by number.
    ''' </summary>
    <Category("Barcode"), _
     DefaultValue(2), _
     Bindable(True), _
     Description("The output image format")> _
    Public Property ImageType() As ImageType
        Get
            Return Me.imageformat
        End Get
        Set(ByVal Value As ImageType)
            Me.imageformat = Value
        End Set
    End Property

    ''' <summary>
    ''' Not clamped anywhere, so a negative margin reaches the handler as a negative pixel count.
    ''' </summary>
    <Category("Barcode"), _
     DefaultValue(200), _
     Bindable(True), _
     Description("The left margin of the barcode")> _
    Property LeftMargin() As Double
        Get
            Return Me._leftmargin
        End Get
        Set(ByVal Value As Double)
            Me._leftmargin = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(10), _
     Bindable(True), _
     Description("The width of the narrow bar")> _
    Public Property NarrowBarWidth() As Double
        Get
            Return Me._narrowbarwidth
        End Get
        Set(ByVal Value As Double)
            Me._narrowbarwidth = Value
        End Set
    End Property

    <Category("Barcode"), _
        DefaultValue(1), _
        Bindable(True), _
     Description("The ratio of the overall height to width")> _
    Public Property PDFAspectRatio() As Double
        Get
            Return Me.aspectratio
        End Get
        Set(ByVal Value As Double)
            Me.aspectratio = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("the maximum number of codeword columns in a PDF417 symbol")> _
    Public Property PDFMaxCols() As Integer
        Get
            Return Me.maxcols
        End Get
        Set(ByVal Value As Integer)
            Me.maxcols = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("the maximum number of codeword rows in a PDF417 symbol")> _
    Public Property PDFMaxRows() As Integer
        Get
            Return Me.maxrows
        End Get
        Set(ByVal Value As Integer)
            Me.maxrows = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(30), _
     Bindable(True), _
     Description("The height of the module in a PDF417 symbol")> _
    Public Property PDFModuleHeight() As Double
        Get
            Return Me.moduleheight
        End Get
        Set(ByVal Value As Double)
            Me.moduleheight = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(10), _
     Bindable(True), _
     Description("The width of the module in a PDF417 symbol")> _
    Public Property PDFModuleWidth() As Double
        Get
            Return Me.modulewidth
        End Get
        Set(ByVal Value As Double)
            Me.modulewidth = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(9), _
     Bindable(True), _
     Description("The security level of PDF417 symbol")> _
    Public Property PDFSecurityLevel() As Integer
        Get
            Return Me.securitylevel
        End Get
        Set(ByVal Value As Integer)
            Me.securitylevel = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(False), _
     Bindable(True), _
     Description("True if setting for truncated")> _
    Public Property PDFTruncatedSymbol() As Boolean
        Get
            Return Me.truncated
        End Get
        Set(ByVal Value As Boolean)
            Me.truncated = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain multiplier, so Render passes it through without the mils-to-pixel conversion.
    ''' </summary>
    <Category("Barcode"), _
     DefaultValue(3), _
     Bindable(True), _
     Description("The ratio of width bar to narrow bar")> _
    Public Property Ratio() As Integer
        Get
            Return Me._ratio
        End Get
        Set(ByVal Value As Integer)
            Me._ratio = Value
        End Set
    End Property

    <Category("Barcode"), _
      DefaultValue(0), _
      Bindable(True), _
      Description("Rotate barcode image in clockwise")> _
    Public Property Rotation() As Rotation
        Get
            Return Me._rotation
        End Get
        Set(ByVal Value As Rotation)
            Me._rotation = Value
        End Set
    End Property

    <Category("Barcode"), _
    DefaultValue(True), _
    Bindable(True), _
    Description("True if showing the human readable text")> _
    Public Property ShowText() As Boolean
        Get
            Return Me._showtext
        End Get
        Set(ByVal Value As Boolean)
            Me._showtext = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("Select Barcode Symbology")> _
    Public Property SymbologyID() As Symbology
        Get
            Return Me._symbology
        End Get
        Set(ByVal Value As Symbology)
            Me._symbology = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("Human Readable Text Alignment ")> _
    Public Property TextAlignment() As TextAlignment
        Get
            Return CType(Me._textalignment, TextAlignment)
        End Get
        Set(ByVal Value As TextAlignment)
            Me._textalignment = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("The top margin of the human readable text")> _
    Public Property TextMargin() As Double
        Get
            Return Me._textmargin ' in mils
        End Get
        Set(ByVal Value As Double)
            Me._textmargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given; the escaping for the query string happens only inside Render.
    ''' </summary>
    <Category("Barcode"), _
     DefaultValue("1234567890"), _
     Bindable(True), _
     Description("The message to be encoded")> _
    Public Property TextToEncode() As String
        Get
            Return Me.text
        End Get
        Set(ByVal Value As String)
            Me.text = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(True), _
     Bindable(True), _
     Description(" Stretch human readable text")> _
    Public Property TextToStretch() As Boolean
        Get
            Return Me._texttostretch
        End Get
        Set(ByVal Value As Boolean)
            Me._texttostretch = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue("ASP.NET BARCODE CONTROL"), _
     Bindable(True), _
     Description("The top comment of the control")> _
    Public Property TopComment() As String
        Get
            Return Me._topcomment
        End Get
        Set(ByVal Value As String)
            Me._topcomment = Value
        End Set
    End Property

    <Category("Barcode"), _
     DefaultValue(0), _
     Bindable(True), _
     Description("The left margin of the top comment")> _
    Public Property TopCommentLeftMargin() As Double
        Get
            Return Me._topcommentleftmargin
        End Get
        Set(ByVal Value As Double)
            Me._topcommentleftmargin = Value
        End Set
    End Property

    <Category("Barcode"), _
    DefaultValue(0), _
    Bindable(True), _
    Description("The top margin of the top comment")> _
   Public Property TopCommentTopMargin() As Double
        Get
            Return Me._topcommenttopmargin
        End Get
        Set(ByVal Value As Double)
            Me._topcommenttopmargin = Value
        End Set
    End Property

    <Category("Barcode"), _
    DefaultValue(200), _
    Bindable(True), _
    Description("The top margin of the barcode")> _
   Public Property TopMargin() As Double
        Get
            Return Me._topmargin
        End Get
        Set(ByVal Value As Double)
            Me._topmargin = Value
        End Set
    End Property

#End Region

#Region " Functions "
    ''' <summary>
    ''' Replaces the base rendering entirely: MyBase.Render is not called, so no wrapping element,
    ''' id, CssClass or style attributes are written, only the img tag.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim textinascii As Integer
        ' Works on a local copy so escaping never changes the stored field; this local hides the
        ' property of the same name inside Render.
        Dim TextToEncode As String = ""
        TextToEncode = Me.text

        'For datamatrix module size (convert from 1/1000 of inch to 96 dpi for .Net use) 
        Dim DMMS As Integer = CInt((Me._datamatrixmodulesize * 96.0) / 1000)
        ' CInt rounds to the nearest integer, so any size below about 5.2 mils rounds to 0; that
        ' is raised to 2 here, not to 1 as for the other modules.
        If DMMS <= 0 Then DMMS = 2

        ' Convert dimension to .net 96 dpi (number of dot per inch)
        Dim m_ModuleWidth As Integer = CInt((Me.modulewidth * 96) / 1000)
        ' Defaults: a module width of 10 mils gives 0.96, which rounds to 1 px; a height of 30
        ' mils gives 2.88, which rounds to 3 px.
        Dim m_ModuleHeight As Integer = CInt((Me.moduleheight * 96) / 1000)

        ' The module (either Barcode and 2D) cannot be less than 1
        If m_ModuleWidth <= 0 Then m_ModuleWidth = 1
        If m_ModuleHeight <= 0 Then m_ModuleHeight = 1

        ' Convert all dimensions to .Net 96 dpi
        Dim m_NarrowBarWidth As Integer = CInt((Me._narrowbarwidth * 96) / 1000)
        ' Defaults: a narrow bar of 10 mils gives 0.96, which rounds to 1 px; a bar height of 1000
        ' mils gives 96 px.
        Dim m_BarHeight As Integer = CInt((Me._barheight * 96) / 1000)

        ' The line width cannot be less than 1
        If m_NarrowBarWidth <= 0 Then
            m_NarrowBarWidth = 1
        End If
        ' A bar height below 1 is changed to the default value
        ' 10 dots approximate to 72/96 inch
        If m_BarHeight <= 0 Then
            m_BarHeight = 10
        End If
        ' Margins have no minimum: a value of 0 stays 0 and a negative value stays negative after
        ' rounding.
        Dim m_LeftMargin As Integer = CInt((Me._leftmargin * 96) / 1000)
        Dim m_TopMargin As Integer = CInt((Me._topmargin * 96) / 1000)

        Dim m_TopCommentLeftMargin As Integer = CInt((Me._topcommentleftmargin * 96) / 1000)
        Dim m_TopCommentTopMargin As Integer = CInt((Me._topcommenttopmargin * 96) / 1000)

        ' The default of 0 mils gives 0 px.
        Dim m_TextMargin As Integer = CInt((Me._textmargin * 96) / 1000)

        Dim m_strBarcodeText As String = ""
        Dim letter As Integer
        ' Escapes every character outside 0-9, A-Z and a-z, except '~' and codes from 255 up.
        ' Codes below 'z' become "~0" plus the code in two digits, so a space (32) becomes "~032" and
        ' '&' (38) becomes "~038". Codes above 'z' become "~" plus the code, so '{' (123) becomes
        ' "~123". '~' (126) itself passes through unchanged. A Nothing TextToEncode throws here;
        ' an empty one gives an empty text parameter.
        For letter = 0 To TextToEncode.Length - 1

            ' Only this branch pads to three digits, because codes 0 to 47 can have a single
            ' digit: a code of 7 becomes "~007". Escaping '"' (34) to "~034" also stops the text
            ' from closing the src attribute early.
            If TextToEncode(letter) >= ChrW(0) AndAlso TextToEncode(letter) < "0"c Then '48 then
                textinascii = AscW(TextToEncode(letter))
                m_strBarcodeText = m_strBarcodeText & "~" & textinascii.ToString("000")
            ElseIf TextToEncode(letter) > "9"c AndAlso TextToEncode(letter) < "A"c Then '65
                textinascii = AscW(TextToEncode(letter))
                m_strBarcodeText = m_strBarcodeText & "~0" & textinascii.ToString
            ElseIf TextToEncode(letter) > "Z"c AndAlso TextToEncode(letter) < "a"c Then '96
                textinascii = AscW(TextToEncode(letter))
                m_strBarcodeText = m_strBarcodeText & "~0" & textinascii.ToString
            ElseIf TextToEncode(letter) > "z"c AndAlso TextToEncode(letter) < ChrW(255) AndAlso TextToEncode(letter) <> "~"c Then '255
                textinascii = AscW(TextToEncode(letter))
                m_strBarcodeText = m_strBarcodeText & "~" & textinascii.ToString
            Else
                m_strBarcodeText = m_strBarcodeText & TextToEncode(letter)
            End If
        Next
        ' The escaped form replaces the local copy only, so TextToEncode still returns the
        ' unescaped text.
        TextToEncode = m_strBarcodeText

        ' Every setting travels as a query parameter to whatever serves ImageService.axd, so these
        ' parameter names and value formats must match what that handler reads. Only the text is
        ' escaped by the loop above; the top comment and font name are URL-encoded, and the other
        ' strings are appended as they stand.
        Dim strInsert As String = "<img src=""ImageService.axd?"

        ' Enum settings are sent as their integer values; textinascii is reused here as scratch
        ' space.
        textinascii = CInt(Me._symbology)
        strInsert &= "symbology=" & textinascii.ToString
        strInsert &= "&text=" & TextToEncode
        ' Color.Name gives a known colour's name such as "Black", but for a colour built from ARGB
        ' values it gives hex digits, so the handler receives either form.
        strInsert &= "&forecolor=" & Me._forecolor.Name
        strInsert &= "&backcolor=" & Me._backcolor.Name
        strInsert &= "&fontname=" & HttpUtility.UrlEncode(Me.txtFont.Name.ToString)
        ' Single.ToString follows the current culture, so the decimal separator sent for a size
        ' such as 10.5 depends on the server's culture; aspectratio below behaves the same.
        strInsert &= "&fontsize=" & Me.txtFont.Size.ToString
        ' Sent as the Unit's number, not converted from mils like the margins.
        strInsert &= "&height=" & Me.Height.Value.ToString
        strInsert &= "&width=" & Me.Width.Value.ToString
        strInsert &= "&leftmargin=" & m_LeftMargin.ToString
        strInsert &= "&topmargin=" & m_TopMargin.ToString
        textinascii = CInt(Me._rotation)
        strInsert &= "&rotation=" & textinascii.ToString
        ' A Nothing top comment makes Render throw here; UrlEncode turns spaces into '+', so the
        ' default comment is sent as "ASP.NET+BARCODE+CONTROL".
        strInsert &= "&topcomment=" & HttpUtility.UrlEncode(Me._topcomment.ToString)
        strInsert &= "&topcommenttopmargin=" & m_TopCommentTopMargin.ToString
        strInsert &= "&topcommentleftmargin=" & m_TopCommentLeftMargin.ToString
        ' The enum's name is sent, for example "Jpeg" for the default, not its number.
        strInsert &= "&imageformat=" & Me.imageformat.ToString()
        ' Boolean settings arrive at the handler as "True" or "False".
        strInsert &= "&addcheckdigit=" & Me._addcheckdigit.ToString
        strInsert &= "&ratio=" & Me._ratio.ToString
        strInsert &= "&addcheckdigittotext=" & Me._addcheckdigittotext.ToString
        strInsert &= "&narrowbarwidth=" & m_NarrowBarWidth.ToString
        strInsert &= "&barheight=" & m_BarHeight.ToString
        strInsert &= "&textmargin=" & m_TextMargin.ToString
        strInsert &= "&showtext=" & Me._showtext.ToString
        strInsert &= "&bearerbars=" & Me._bearerbars.ToString
        strInsert &= "&texttostretch=" & Me._texttostretch.ToString
        textinascii = CInt(Me._textalignment)
        strInsert &= "&textalignment=" & textinascii.ToString
        strInsert &= "&modulewidth=" & m_ModuleWidth.ToString
        strInsert &= "&moduleheight=" & m_ModuleHeight.ToString
        strInsert &= "&aspectratio=" & Me.aspectratio.ToString
        strInsert &= "&maxcols=" & Me.maxcols.ToString
        strInsert &= "&maxrows=" & Me.maxrows.ToString
        strInsert &= "&securitylevel=" & Me.securitylevel.ToString
        strInsert &= "&truncated=" & Me.truncated.ToString
        textinascii = CInt(Me._encodationmode)
        strInsert &= "&encodationmode=" & textinascii.ToString
        textinascii = CInt(Me._datamatrixsize)
        strInsert &= "&datamatrixsize=" & textinascii.ToString
        ' Sent as the pixel value computed at the top of Render, which has a minimum of 2.
        strInsert &= "&datamatrixmodulesize=" & DMMS.ToString

        ' Closes the src attribute and the tag; nothing is written after it.
        strInsert &= """>"
        writer.Write(strInsert)
    End Sub
#End Region

End Class
End Namespace
