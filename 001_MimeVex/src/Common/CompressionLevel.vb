' Names four compression levels, from BestCompression (0) to NoCompression (3).
Namespace Common
    Public Enum CompressionLevel
        BestCompression
        DefaultCompression
        BestSpeed
        NoCompression
    End Enum
End Namespace
