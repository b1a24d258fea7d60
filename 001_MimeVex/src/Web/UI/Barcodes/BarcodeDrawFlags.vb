Namespace Web.UI.Barcodes
#Region "Flags"

''' <summary>
''' Provides values to indicate properties of the output to be generated.
''' </summary>
<Flags()> _
Public Enum BarcodeDrawFlags As Long
    ''' <summary>
    ''' The additional information (add-on) text appears at the bottom of the barcode.
    ''' </summary>
    AddOnTextAtBottom = &H100

    ''' <summary>
    ''' The additional information (add-on) text appears at the top of the barcode.
    ''' </summary>
    AddOnTextAtTop = &H80

    ''' <summary>
    ''' Indicates that barcode will be aligned with the bottom of the bounding rectangle.
    ''' </summary>
    Bottom = &H4000

    ''' <summary>
    ''' Causes the Barcode SDK to calculate the size of the barcode keeping its aspect ratio.
    ''' If the barcode is too large to fit into the bounding rectangle, it will still be drawn 
    ''' but will be clipped.
    ''' </summary>
    CalculateSizeOnly = &H10000

    ''' <summary>
    ''' Indicates that the barcode will be aligned at the center of the bounding rectangle
    ''' </summary>
    Center = &H4

    ''' <summary>
    ''' Causes the barcode to be clipped according to the outer boundary of the area that 
    ''' can be drawn on by the device.
    ''' </summary>
    Clip = &H100000

    ''' <summary>
    ''' Indicates that only the background of the barcode will be drawn. Parameters 
    ''' that control the drawing of the background (draw type, margins, colors) are 
    ''' processed in the normal manner.
    ''' </summary>
    DrawBackgroundOnly = &H800000

    ''' <summary>
    ''' Indicates that only the text portion of the barcode is to be drawn in the 
    ''' specified bounding rectangle.  If either <b>HideAddOnText</b> or <b>HideMainText</b> 
    ''' is used, those flag settings will be ignored.  For the purposes of calculation, 
    ''' leading and trailing bars are not considered to be part of the barcode.
    ''' </summary>
    DrawTextOnly = &H400000

    ''' <summary>
    ''' Indicates that the additional information (add-on) text will not be drawn
    ''' </summary>
    HideAddOnText = &H40

    ''' <summary>
    ''' Indicates that the main text will not be drawn
    ''' </summary>
    HideMainText = &H20

    ''' <summary>
    ''' Indicates that the barcode will be aligned on the left of the bounding rectangle
    ''' </summary>
    Left = &H1

    ''' <summary>
    ''' The main text appears at the bottom of the barcode.
    ''' </summary>
    MainTextAtBottom = &H400

    ''' <summary>
    ''' The main text appears at the top of the barcode.
    ''' </summary>
    MainTextAtTop = &H200

    ''' <summary>
    ''' Indicates that barcode will be aligned in the center of the bounding rectangle
    ''' </summary>
    Middle = &H8000

    ''' <summary>
    ''' Indicates that no background should be drawn. For example, no background color, 
    ''' no background drawing types, no lead or tail features, and so on.
    ''' </summary>
    NoDrawBackground = &H8

    ''' <summary>
    ''' Restores the Bitmap and other related important settings associated with 
    ''' the graphic device to its previously saved state.
    ''' </summary>
    NoRestoreGraphicsState = &H2000000

    ''' <summary>
    ''' Provides for no change to text dimensions due to the bounding rectangle size.
    ''' </summary>
    NoStretchText = &H40000

    ''' <summary>
    ''' Guarantees that horizontal width in pixels for modules is an integral 
    ''' parameter, thus mapping to a sharp edge for the bars.
    ''' </summary>
    NotPixelAligned = &H20000

    ''' <summary>
    ''' Forces normal fonts for UPC supplementals.
    ''' </summary>
    NoUpcSmallFont = &H800

    ''' <summary>
    ''' Indicates to the drawing process that the entire bounding rectangle specified 
    ''' for the bitmap is to be drawn on, and not just the areas occupied by the main 
    ''' portion of the barcode image produced.  If any text information also appears to 
    ''' fit within the specified bounds of the rectangle, it will also be drawn.
    ''' </summary>
    PaintWholeRect = &H200000

    ''' <summary>
    ''' Preserve aspect ratio of the text and the barcode, unless impossible to
    ''' keep a minimum size.
    ''' </summary>
    RetainAspectRatio = &H1000

    ''' <summary>
    ''' Indicates that the barcode will be aligned on the right of the 
    ''' bounding rectangle
    ''' </summary>
    Right = &H2

    ''' <summary>
    ''' Draws the start and stop characters in the resulting Code 39 image output.
    ''' </summary>
    ShowCode39StartStop = &H80000

    ''' <summary>
    ''' Indicates that barcode will be aligned with the top of the bounding rectangle.
    ''' </summary>
    Top = &H2000

    ''' <summary>
    ''' Forces all bars to the default "bar height ratio", currently at 0.85, ignoring 
    ''' original ratio, if any, passed in lpBarcodeDefaults. Bars are also made uniform 
    ''' if barcode is a UPC-A, UPC-E, Interleaved 2 of 5, or Code 39.
    ''' </summary>
    UniBarHeight = &H10

    ''' <summary>
    ''' Parameterizes the base number of pixels per module.
    ''' </summary>
    WidthPerModule = &H1000000
End Enum

#End Region

End Namespace
