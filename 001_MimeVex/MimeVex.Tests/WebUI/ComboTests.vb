Imports System.Text.RegularExpressions

''' <summary>
''' The zalvalin Combo on WebUI/Site/Combo.aspx, run in-process: its button, list columns and
''' the first page of items from GetPage.
''' </summary>
Public Class ComboTests
    Implements IClassFixture(Of PageHost)

    Private ReadOnly _host As PageHost

    Public Sub New(ByVal host As PageHost)
        _host = host
    End Sub

    <Fact>
    Public Sub RendersItsButtonColumnsAndFirstPageOfItems()
        Dim html As String = _host.Get("Combo.aspx")
        Dim combo As String = Regex.Match(html, "<ntb:Combo id=""cb"" PageSize=""2"">.*?</ntb:Combo>", RegexOptions.Singleline).Value
        Assert.Contains("<ntb:ComboButton CSSClassName=""btn"" Width=""20""></ntb:ComboButton>", combo)
        Assert.Contains("<ntb:ComboColumnDefinition DataFieldName=""Id"" HeaderLabel=""No."" Width=""30"" />", combo)
        Assert.Contains("<ntb:ComboColumnDefinition DataFieldName=""Name"" HeaderLabel=""Name"" />", combo)
        Assert.Equal(2, Regex.Matches(combo, "<ntb:ComboItem ").Count)
        Assert.Contains("<ntb:ComboItem Id=""2"" Name=""Bob"" />", combo)
    End Sub
End Class
