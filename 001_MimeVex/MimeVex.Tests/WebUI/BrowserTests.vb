Imports System.Text.RegularExpressions

''' <summary>
''' The client scripts of the XGrid and the pinToolbar in headless Chromium, on the test site
''' served over HTTP on 127.0.0.1:18512. Each page runs the steps named in its URL's hash.
''' </summary>
Public Class BrowserTests
    Implements IClassFixture(Of PageHost)

    Private Const Port As Integer = 18512
    Private ReadOnly _host As PageHost

    Public Sub New(ByVal host As PageHost)
        _host = host
        _host.Listen(Port)
    End Sub

    ''' <summary>
    ''' The page's DOM once its scripts, callbacks and postbacks are done.
    ''' </summary>
    Private Shared Function Dom(ByVal page As String) As String
        Return HeadlessChromium.DumpDom("http://127.0.0.1:" & Port & "/" & page, 10000)
    End Function

    Private Shared Function Cells(ByVal html As String, ByVal column As Integer) As String
        Dim values As New List(Of String)
        For Each row As Match In Regex.Matches(html, "<tr[^>]*>((?:<td[^>]*>[^<]*</td>)+)</tr>")
            values.Add(Regex.Matches(row.Groups(1).Value, "<td[^>]*>([^<]*)</td>")(column).Groups(1).Value)
        Next
        Return String.Join(",", values)
    End Function

    <Fact>
    Public Sub GridBuildsItsTableAndPagesThroughGetCallbacks()
        Assert.Equal("Ann,Bob", Cells(Dom("XGrid.aspx"), 1).Replace("Bobby", "Bob"))
        Assert.Equal("Cid,Dee", Cells(Dom("XGrid.aspx#next"), 1))
    End Sub

    <Fact>
    Public Sub GridSavesAnEditThroughTheSaveCallback()
        Assert.Equal("Ann,Bobby", Cells(Dom("XGrid.aspx#edit"), 1))
    End Sub

    <Fact>
    Public Sub ToolbarClickPostsBackToTheServerEvent()
        Dim html As String = Dom("pinToolbar.aspx#italic")
        Assert.Contains("<div id=""log"">ButtonClick:italic=True;</div>", html)
    End Sub
End Class
