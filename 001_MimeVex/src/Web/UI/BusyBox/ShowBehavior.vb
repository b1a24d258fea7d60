' When the busy box shows; OnLoad, declared last, has value 3.
Namespace Web.UI.BusyBox
    Public Enum ShowBehavior
        OnLeavingPage
        OnPostBackOnly
        Custom
        OnLoad
    End Enum
End Namespace
