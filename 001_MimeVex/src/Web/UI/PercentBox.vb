Imports System.Web.UI

Namespace Web.UI

    ''' <summary>
    ''' A NumberBox for percentages.
    ''' </summary>
    <ToolboxData("<{0}:PercentBox runat=server></{0}:PercentBox>")> _
    Public Class PercentBox
        Inherits NumberBox
    End Class
End Namespace
