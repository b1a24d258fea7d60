Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate where to clear excess color.
''' </summary>
Public Enum BarcodeClearArea
    ''' <summary>
    ''' Excess color clears from the bottom of the barcode.
    ''' </summary>
    Bottom = 4

    ''' <summary>
    ''' Excess color clears from the left of the barcode.
    ''' </summary>
    Left = 1

    ''' <summary>
    ''' Excess color clears from the middle of the barcode.
    ''' </summary>
    Middle = 5

    ''' <summary>
    ''' Excess color clears from the right of the barcode.
    ''' </summary>
    Right = 3

    ''' <summary>
    ''' Excess color clears from the top of the barcode.
    ''' </summary>
    Top = 2
End Enum

#End Region

End Namespace
