Imports System.Text.RegularExpressions

''' <summary>
''' The Toolbar (namespace Web.UI.Toolbar) on WebUI/Site/Toolbar.aspx, run in-process.
''' </summary>
Public Class ToolbarTests
    Implements IClassFixture(Of PageHost)

    Private ReadOnly _host As PageHost

    Public Sub New(ByVal host As PageHost)
        _host = host
    End Sub

    <Fact>
    Public Sub ItemsRenderInOneRowAndADisabledItemCanBeLeftOut()
        Dim html As String = _host.Get("Toolbar.aspx")
        ' Singleline lets . cross line breaks, and the non-greedy match stops at the first closing
        ' table.
        Dim table As String = Regex.Match(html, "<table id=""bar"">.*?</table>", RegexOptions.Singleline).Value
        ' Exactly one <tr> in the toolbar table means every item renders in a single row.
        Assert.Equal(1, Regex.Matches(table, "<tr>").Count)
        Assert.Contains("<td><span id=""bar_name"">Name:</span></td>", table)
        ' [^>]* allows other attributes before type, and \$ matches the $ in the posted name
        ' bar$text.
        Assert.Matches("<td><input[^>]* type=""text"" name=""bar\$text"" value=""abc""", table)
        Assert.DoesNotContain("Off", table)
    End Sub
End Class
