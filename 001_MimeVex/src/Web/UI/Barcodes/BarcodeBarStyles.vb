Namespace Web.UI.Barcodes

#Region "Flags"

''' <summary>
''' Provides values to represent the predefined style of a barcode that 
''' determines if the barcode is drawn with a height equal to or less than 
''' the original bar height.
''' </summary>
<Flags()> _
<CLSCompliant(False)> _
Public Enum BarcodeBarStyles As UInteger
    ''' <summary>
    ''' Specifies to the BARCODE DLL to draw the bars higher than the original bar height.
    ''' </summary>
    AddOnBar = &H8

    ''' <summary>
    ''' Specifies to the BARCODE DLL to draw only the bar pieces which are longer than 
    ''' the original bar height.
    ''' </summary>
    HigherBar = &H40

    ''' <summary>
    ''' Specifies to the BARCODE DLL to draw the bar longer or higher than the original 
    ''' bar height.This bar style is similar to bar10.
    ''' </summary>
    LongBar = &H10&

    ''' <summary>
    ''' Specifies to the BARCODE DLL to draw only the bar pieces which are shorter than 
    ''' the original bar height.
    ''' </summary>
    LowerBar = &H20
End Enum

#End Region

End Namespace
