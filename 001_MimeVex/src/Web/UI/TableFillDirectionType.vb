' Fill order: AcrossRows (value 0) or DownColumns.
Namespace Web.UI
    Public Enum TableFillDirectionType
        AcrossRows
        DownColumns
    End Enum
End Namespace
