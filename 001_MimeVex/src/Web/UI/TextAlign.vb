' Text alignment; here Center is last with value 2, unlike in Align.
Namespace Web.UI
    Public Enum TextAlign
        Left
        Right
        Center
    End Enum
End Namespace
