Namespace Barcode.QRCode
''' <summary>
''' The declared order gives or0 0 through or270 3, so the value times 90 is the angle in degrees.
''' </summary>
Public Enum enumOrientation
    ''' <summary>
    ''' Top of the QRCode bar code appears straight.
    ''' </summary>
    or0
    ''' <summary>
    ''' Top of the QRCode is horizontal and toward the left. Instruct the scanner to rotate 90 degrees to read the bar code.
    ''' </summary>
    or90
    ''' <summary>
    ''' The top of the QRCode bar code appears up-side-down. Instruct the scanner to rotate 180 degrees to read the bar code.
    ''' </summary>
    or180
    ''' <summary>
    ''' The top of the QRCode appears horizontal and to the right. Instruct the scanner to rotate 270 degrees to read the bar code.
    ''' </summary>
    or270
End Enum
End Namespace
