' Strip alignment: Left (value 0), Center, Right or Justify.
Namespace Web.UI
    Public Enum TabStripAlign
        Left
        Center
        Right
        Justify
    End Enum
End Namespace
