Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI

''' <summary>
''' DataGridNavigator's commands at the grid's edges, its button count range and a missing grid.
''' </summary>
Public Class PagerRulesTests
    ''' <summary>
    ''' ByRef hands the grid back, so tests can move CurrentPageIndex; 7 rows at 2 a page make 4
    ''' pages, indices 0 to 3.
    ''' </summary>
    Private Shared Function Pager(ByRef grid As DataGrid) As DataGridNavigator
        Dim page As New Page
        grid = New DataGrid With {.ID = "Grid1", .AllowPaging = True, .PageSize = 2}
        Dim t As New DataTable
        t.Columns.Add("N", GetType(Integer))
        For i As Integer = 1 To 7
            t.Rows.Add(i)
        Next
        grid.DataSource = t
        grid.DataBind()
        Dim nav As New DataGridNavigator With {.ID = "Nav1", .DataGridName = "Grid1"}
        ' Both controls sit on one Page, so DataGridName "Grid1" can be resolved to the grid.
        page.Controls.Add(grid)
        page.Controls.Add(nav)
        Return nav
    End Function

    Private Shared Function Ask(ByVal nav As DataGridNavigator, ByVal argument As String) As String
        Dim got As CommandEventArgs = Nothing
        AddHandler nav.Command, Sub(s, e) got = e
        ' RaisePostBackEvent is called through IPostBackEventHandler, the interface the control
        ' implements.
        CType(nav, IPostBackEventHandler).RaisePostBackEvent(argument)
        ' "none" means no Command event was raised for that argument.
        Return If(got Is Nothing, "none", got.CommandName & "=" & CStr(got.CommandArgument))
    End Function

    <Fact>
    Public Sub CommandsStayWithinThePages()
        Dim grid As DataGrid = Nothing
        Dim nav As DataGridNavigator = Pager(grid)
        ' PREV on page 0 stays at 0; NEXT from 0 gives 1.
        Assert.Equal("PREV=0", Ask(nav, "PREV"))
        Assert.Equal("NEXT=1", Ask(nav, "NEXT"))
        grid.CurrentPageIndex = 3
        ' NEXT on the last page, 3, stays at 3.
        Assert.Equal("NEXT=3", Ask(nav, "NEXT"))
        ' An index past the last page counts as the last page.
        grid.CurrentPageIndex = 9
        Assert.Equal("PREV=2", Ask(nav, "PREV"))
        Assert.Equal("LAST=3", Ask(nav, "LAST"))
        Assert.Equal("FIRST=0", Ask(nav, "FIRST"))
        Assert.Equal("none", Ask(nav, "OTHER"))
        ' A PAGE_ argument with a non-numeric number throws FormatException instead of being
        ' ignored.
        Assert.Throws(Of FormatException)(Sub() Ask(nav, "PAGE_x"))
    End Sub

    <Fact>
    Public Sub ButtonCountRangeAndMissingGrid()
        Dim grid As DataGrid = Nothing
        Dim nav As DataGridNavigator = Pager(grid)
        ' 21 is accepted while 2 and 22 are refused, and a refused value leaves the earlier one in
        ' place.
        nav.PageButtonCount = 21
        Assert.Throws(Of ArgumentException)(Sub() nav.PageButtonCount = 2)
        Assert.Throws(Of ArgumentException)(Sub() nav.PageButtonCount = 22)
        Assert.Equal(21, nav.PageButtonCount)
        nav.DataGridName = "Nope"
        ' The grid is looked up when dgData is read, and the message is the control's ID,
        ' ".DataGridName : Couldn't find assigned object '", and the name.
        Dim e As System.Web.HttpException = Assert.Throws(Of System.Web.HttpException)(Function() nav.dgData)
        Assert.Equal("Nav1.DataGridName : Couldn't find assigned object 'Nope'.", e.Message)
    End Sub
End Class
