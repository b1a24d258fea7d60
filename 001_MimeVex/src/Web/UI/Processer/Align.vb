' Horizontal alignment: Left (value 0), Center or Right.
Namespace Web.UI.Processer
    Public Enum Align
        Left
        Center
        Right
    End Enum
End Namespace
