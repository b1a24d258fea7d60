' Ticker kinds: Default, bracketed as a keyword, is value 0; then StatusBar.
Namespace Web.UI
    Public Enum TickerType
        [Default]
        StatusBar
    End Enum
End Namespace
