' Friend browser categories; Netscape is value 0 and Unknown is last.
Namespace Web.UI.RichHelpTipControl
    Friend Enum BrowserType
        Netscape
        IE
        IEdownlevel
        Opera
        Unknown
    End Enum
End Namespace
