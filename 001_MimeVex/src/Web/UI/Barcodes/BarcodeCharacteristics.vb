Namespace Web.UI.Barcodes

#Region "Flags"

''' <summary>
''' Provides values that describe characteristics of the barcode.
''' </summary>
<CLSCompliant(False)> _
<Flags()> _
Public Enum BarcodeCharacteristics As UInteger
    ''' <summary>
    ''' Indicates that the barcode can contain additional information.
    ''' </summary>
    HasAddOn = &H1
End Enum

#End Region

End Namespace
