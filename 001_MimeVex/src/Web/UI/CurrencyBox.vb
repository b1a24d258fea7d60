Imports System.Web.UI

Namespace Web.UI

    ''' <summary>
    ''' A NumberBox for money amounts.
    ''' </summary>
    <ToolboxData("<{0}:CurrencyBox runat=server></{0}:CurrencyBox>")> _
    Public Class CurrencyBox
        Inherits NumberBox
    End Class
End Namespace
