Namespace Barcode.Aztec
    ''' <summary>
    ''' Values run 0 to 3 in quarter turns, so the angle in degrees is the value times 90; for
    ''' example, or270 is 3. Keep this order.
    ''' </summary>
    Public Enum enumOrientation
        ''' <summary>
        ''' Top of the Aztec Code bar code appears straight.
        ''' </summary>
        or0
        ''' <summary>
        ''' Top of the Aztec Code is horizontal and toward the left. Instruct the scanner to rotate 90 degrees to read the bar code.
        ''' </summary>
        ''' <remarks></remarks>
        or90
        ''' <summary>
        ''' The top of the Aztec Code bar code appears up-side-down. Instruct the scanner to rotate 180 degrees to read the bar code.
        ''' </summary>
        ''' <remarks></remarks>
        or180
        ''' <summary>
        ''' The top of the Aztec Code appears horizontal and to the right. Instruct the scanner to rotate 270 degrees to read the bar code.
        ''' </summary>
        ''' <remarks></remarks>
        or270
    End Enum
End Namespace
