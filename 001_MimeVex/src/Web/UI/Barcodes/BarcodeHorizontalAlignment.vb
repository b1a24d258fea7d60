Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate the horizontal alignment of the barcode within its bounding rectangle
''' </summary>
Public Enum BarcodeHorizontalAlignment
    ''' <summary>
    ''' The barcode will be left-aligned within the bounding rectangle.
    ''' </summary>
    Left

    ''' <summary>
    ''' The barcode will be center-aligned within the bounding rectangle.
    ''' </summary>
    Center

    ''' <summary>
    ''' The barcode will be right-aligned within the bounding rectangle.
    ''' </summary>
    Right
End Enum

#End Region

End Namespace
