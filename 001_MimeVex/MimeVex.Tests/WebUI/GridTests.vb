Imports System.Data
Imports MimeVex.Web.UI

Public Class GridTests
    ''' <summary>
    ''' Rows keep the order the ids are given in, so tests can start from unsorted data; Name is "n"
    ''' plus the id.
    ''' </summary>
    Private Shared Function Table(ParamArray ids As Integer()) As DataTable
        Dim t As New DataTable
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("Name", GetType(String))
        For Each id As Integer In ids
            t.Rows.Add(id, "n" & id)
        Next
        Return t
    End Function

    Private Shared Function NewGrid() As Grid
        Dim g As New Grid
        Dim level As New GridLevel
        ' One level keyed by Id; later tests expand deeper levels through this same level.
        level.DataKeyField = "Id"
        Dim column As New GridColumn
        column.DataField = "Id"
        level.Columns.Add(column)
        g.Levels.Add(level)
        Return g
    End Function

    Private Shared Function Ids(ByVal items As GridItemCollection) As String
        Dim s As New List(Of String)
        For Each item As GridItem In items
            s.Add(CStr(item("Id")))
        Next
        Return String.Join(",", s)
    End Function

    <Fact>
    Public Sub SortFollowsColumnTypeAndPageIndexStaysInBounds()
        Dim g As Grid = NewGrid()
        g.PageSize = 2
        ' Id is an Integer column, so "Id ASC" sorts 9,10,100 numerically rather than as text;
        ' with two rows a page, page 0 is 9,10 and PageCount is 2 for three rows.
        g.Sort = "Id ASC"
        g.DataSource = Table(10, 9, 100)
        g.DataBind()
        Assert.Equal("9,10", Ids(g.Items))
        Assert.Equal(2, g.PageCount)
        g.Sort = "Id DESC"
        ' Index 7 lies past the last page and is brought back to index 1; in descending order
        ' 100,10,9, that page holds only 9.
        g.CurrentPageIndex = 7
        g.DataBind()
        Assert.Equal("9", Ids(g.Items))
        ' A negative index is brought up to 0, the first descending page, 100,10.
        g.CurrentPageIndex = -1
        g.DataBind()
        Assert.Equal("100,10", Ids(g.Items))
    End Sub

    <Fact>
    Public Sub ExpandedRowsAskForChildrenAlongTheirKeyPath()
        Dim g As Grid = NewGrid()
        Dim asked As New List(Of String)
        Dim rebinds As Integer = 0
        ' The grid gets its top rows only through this handler, so each rebind rebuilds them from
        ' 1 and 2.
        AddHandler g.NeedDataSource, Sub(s, e) g.DataSource = Table(1, 2)
        AddHandler g.NeedRebind, Sub(s, e)
                                     rebinds += 1
                                     g.DataBind()
                                 End Sub
        AddHandler g.NeedChildDataSource, Sub(s, e)
                                              asked.Add(CStr(e.Item("id")))
                                              ' The child id is the parent's id times ten plus
                                              ' one: 1 gives 11, and 11 gives 111.
                                              e.DataSource = Table(CInt(e.Item("Id")) * 10 + 1)
                                          End Sub
        ' One expand raises NeedRebind once, and during that bind children are asked for only the
        ' expanded row, so row 2 keeps no children.
        g.RaisePostBackEvent("expand:1")
        Assert.Equal(1, rebinds)
        Assert.Equal("1", String.Join(",", asked))
        Assert.Equal("11", Ids(g.Items(0).ChildItems))
        Assert.Equal(0, g.Items(1).ChildItems.Count)

        ' A deeper level reuses the last level, so the child is keyed by its Id under its parent.
        asked.Clear()
        g.RaisePostBackEvent("expand:1/11")
        g.DataBind()
        ' Binding an expanded path asks for children top-down, the parent 1 before its child 11.
        Assert.Equal("1,11", String.Join(",", asked))
        Assert.Equal("111", Ids(g.Items(0).ChildItems(0).ChildItems))

        asked.Clear()
        g.RaisePostBackEvent("collapse:1")
        g.DataBind()
        ' After a collapse, the bind asks for no children at all.
        Assert.Empty(asked)
        Assert.False(g.Items(0).Expanded)
    End Sub
End Class
