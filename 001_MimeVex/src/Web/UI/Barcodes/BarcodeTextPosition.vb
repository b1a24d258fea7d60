Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate where to place barcode text with the barcode image.
''' </summary>
''' <remarks>
''' The <see cref="BarcodeTextPosition.NotShown" /> value indicates that the barcode will
''' draw no text with the barcode.
''' </remarks>
Public Enum BarcodeTextPosition
    ''' <summary>
    ''' Text appears above the barcode image.
    ''' </summary>
    Above

    ''' <summary>
    ''' Text appears below the barcode image.
    ''' </summary>
    Below

    ''' <summary>
    ''' No text will be shown.
    ''' </summary>
    NotShown
End Enum

#End Region

End Namespace
