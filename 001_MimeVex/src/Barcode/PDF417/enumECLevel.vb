Namespace Barcode.PDF417
Public Enum enumECLevel
    ''' <summary>
    ''' The user selects one of nine levels, ranging from 0 to 8. Level 0 consumes the minimum space; Level 8 provides the highest error protection. (0 is default value.)
    ''' </summary>
    ecl_0
    ''' <summary>
    ''' Each member's value equals its level; for example, ecl_5 is 5.
    ''' </summary>
    ecl_1
    ecl_2
    ecl_3
    ecl_4
    ecl_5
    ecl_6
    ecl_7
    ecl_8
End Enum
End Namespace
