''' <summary>
''' Automatic callback mode when the selectedvalue/selectedindex property change
''' </summary>
Public Enum ComboBoxRunningMode
    ''' <summary>
    ''' Do not use call back function
    ''' </summary>
    Client
    ''' <summary>
    ''' Use call back function
    ''' </summary>
    CallBack
End Enum
