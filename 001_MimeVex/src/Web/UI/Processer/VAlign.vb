' Vertical alignment: Top (value 0), Middle or Bottom.
Namespace Web.UI.Processer
    Public Enum VAlign
        Top
        Middle
        Bottom
    End Enum
End Namespace
