Namespace Barcode.PDF417
''' <summary>
''' The value times 90 gives the rotation in degrees, from or0 at 0 to or270 at 3. Do not reorder.
''' </summary>
Public Enum enumOrientation
    ''' <summary>
    ''' Top of the PDF bar code appears straight.
    ''' </summary>
    or0
    ''' <summary>
    ''' Top of the PDF is horizontal and toward the left. Instruct the scanner to rotate 90 degrees to read the bar code.
    ''' </summary>
    or90
    ''' <summary>
    ''' The top of the PDF bar code appears up-side-down. Instruct the scanner to rotate 180 degrees to read the bar code.
    ''' </summary>
    or180
    ''' <summary>
    ''' The top of the PDF appears horizontal and toward the right. Instruct the scanner to rotate 270 degrees to read the bar code.
    ''' </summary>
    or270
End Enum
End Namespace
