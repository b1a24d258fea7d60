Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Specifies the action to take when invalid data is passed to the barcode.
''' </summary>
Public Enum InvalidDataAction
    ''' <summary>
    ''' No action is taken when invalid data is passed to the barcode.
    ''' </summary>
    DisplayNone

    ''' <summary>
    ''' Displays the invalid data separately from the barcode.
    ''' </summary>
    DisplayTextOnly

    ''' <summary>
    ''' Displays a default (invalid) barcode.
    ''' </summary>
    DisplayDefaultBarcode

    ''' <summary>
    ''' Displays the invalid data within the invalid barcode.
    ''' </summary>
    DisplayInvalid

    DrawBackgroundOnly
End Enum

#End Region

End Namespace
