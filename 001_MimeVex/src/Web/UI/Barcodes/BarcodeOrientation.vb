Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate what type of orientation you will use to generate 
''' your barcodes.
''' </summary>
Public Enum BarcodeOrientation
    ''' <summary>
    ''' The camera is normal to the desk surface. 
    ''' </summary>
    BottomFacing = 0

    ''' <summary>
    ''' If facing in the 12 o'clock direction, the right orientation rotates this 
    ''' clockwise 90 degrees. 
    ''' </summary>
    RightFacing = 1

    ''' <summary>
    ''' This is the opposite of bottomFacing. The camera is pointing from the back of the barcode. 
    ''' </summary>
    TopFacing = 2

    ''' <summary>
    ''' The camera is facing in the 9 o'clock direction. It rotates counter-clockwise by 90 degrees. 
    ''' </summary>
    LeftFacing = 3
End Enum

#End Region

End Namespace
