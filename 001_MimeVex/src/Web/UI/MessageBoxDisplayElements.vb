Namespace Web.UI
    ''' <summary>
    ''' The parts of the box that are shown; sent to the client as an integer.
    ''' </summary>
    <System.Flags()> _
    Public Enum MessageBoxDisplayElements
        ElementButton1 = 1
        ElementButton2 = 2
        ElementButton3 = 4
        ElementButton4 = 8
        ElementButtonClose = 16
        ElementInputBox = 32
    End Enum
End Namespace
