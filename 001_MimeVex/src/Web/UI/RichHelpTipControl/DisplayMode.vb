' Display modes: Popup (value 0), Window or Div.
Namespace Web.UI.RichHelpTipControl
    Public Enum DisplayMode
        Popup
        Window
        Div
    End Enum
End Namespace
