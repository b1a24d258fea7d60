Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate the vertical alignment of the barcode within its bounding rectangle.
''' </summary>
Public Enum BarcodeVerticalAlignment
    ''' <summary>
    ''' The barcode will be aligned on the top of the bounding rectangle.
    ''' </summary>
    Top

    ''' <summary>
    ''' The barcode will be aligned in the middle of the bounding rectangle.
    ''' </summary>
    Middle

    ''' <summary>
    ''' The barcode will be aligned at the bottom of the bounding rectangle.
    ''' </summary>
    Bottom
End Enum

#End Region

End Namespace
