Namespace Barcode.QRCode
Public Enum enumMask
    ''' <summary>
    ''' Automatically use the most appropriate mask pattern.
    ''' </summary>
    mkAuto
    ''' <summary>
    ''' mkAuto takes 0, so each mask's value is its number plus one; for example, mk7 is 8.
    ''' </summary>
    mk0
    mk1
    mk2
    mk3
    mk4
    mk5
    mk6
    mk7
End Enum
End Namespace
