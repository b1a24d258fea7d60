Namespace Barcode.MaxiCode
''' <summary>
''' The members are quarter turns numbered 0 to 3, so multiplying by 90 gives degrees; for example,
''' or90 is 1.
''' </summary>
Public Enum enumOrientation
    ''' <summary>
    ''' Top of the MaxiCode bar code appears straight.
    ''' </summary>
    or0
    ''' <summary>
    ''' Top of the MaxiCode is horizontal and toward the left. Instruct the scanner to rotate 90 degrees to read the bar code.
    ''' </summary>
    or90
    ''' <summary>
    ''' The top of the MaxiCode bar code appears up-side-down. Instruct the scanner to rotate 180 degrees to read the bar code.
    ''' </summary>
    or180
    ''' <summary>
    ''' The top of the MaxiCode appears horizontal and to the right. Instruct the scanner to rotate 270 degrees to read the bar code.
    ''' </summary>
    or270
End Enum
End Namespace
