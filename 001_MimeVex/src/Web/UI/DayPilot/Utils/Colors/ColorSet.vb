' Groups three related colors as settable properties with no behavior.
Imports System.Drawing

Namespace Web.UI.DayPilot.Utils.Colors
    Friend Class ColorSet
        Friend Property Color1() As Color
        Property Color2() As Color
        Property Color3() As Color
    End Class
End Namespace
