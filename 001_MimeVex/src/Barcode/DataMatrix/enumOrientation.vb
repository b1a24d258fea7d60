Namespace Barcode.DataMatrix
''' <summary>
''' The value times 90 gives the rotation in degrees; for example, or180 is 2. The order must stay 0
''' to 3.
''' </summary>
Public Enum enumOrientation
    ''' <summary>
    ''' Top of the DataMatrix bar code appears straight.
    ''' </summary>
    or0
	''' <summary>
	''' Top of the DataMatrix is horizontal and toward the upper. Instruct the scanner to rotate 90 degrees to read the bar code.
	''' </summary>
	or90
    ''' <summary>
    ''' The top of the DataMatrix bar code appears up-side-down. Instruct the scanner to rotate 180 degrees to read the bar code.
    ''' </summary>
    or180
    ''' <summary>
    ''' The top of the DataMatrix appears horizontal and toward the lower. Instruct the scanner to rotate 270 degrees to read the bar code.
    ''' </summary>
	or270
End Enum
End Namespace
