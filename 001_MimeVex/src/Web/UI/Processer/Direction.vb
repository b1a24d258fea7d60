' Four directions; LeftToRight is value 0, the unassigned default.
Namespace Web.UI.Processer
    Public Enum Direction
        LeftToRight
        RightToLeft
        ButtomUp
        TopDown
    End Enum
End Namespace
