Namespace Barcode

    ''' <summary>
    ''' DataMatrix symbol size (rows X columns): automatic, the 24 square sizes, then the 6
    ''' rectangular ones.
    ''' </summary>
    Public Enum DataMatrixSize
        SIZE_AUTO
        SIZE_10X10
        SIZE_12X12
        SIZE_14X14
        SIZE_16X16
        SIZE_18X18
        SIZE_20X20
        SIZE_22X22
        SIZE_24X24
        SIZE_26X26
        SIZE_32X32
        SIZE_36X36
        SIZE_40X40
        SIZE_44X44
        SIZE_48X48
        SIZE_52X52
        SIZE_64X64
        SIZE_72X72
        SIZE_80X80
        SIZE_88X88
        SIZE_96X96
        SIZE_104X104
        SIZE_120X120
        SIZE_132X132
        SIZE_144X144
        SIZE_8X18
        SIZE_8X32
        SIZE_12X26
        SIZE_12X36
        SIZE_16X36
        SIZE_16X48
    End Enum

End Namespace
