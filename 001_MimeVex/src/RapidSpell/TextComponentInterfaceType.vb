Namespace RapidSpell
    ''' <summary>
    ''' The kind of text box whose text the client script reads and writes.
    ''' </summary>
    Public Enum TextComponentInterfaceType
        Standard = 0
    End Enum
End Namespace
