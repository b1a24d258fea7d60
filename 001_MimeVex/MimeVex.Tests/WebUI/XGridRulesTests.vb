Imports MimeVex.Web.UI.XGrid
Imports MimeVex.Web.UI.XGrid.Components.Grid
Imports MimeVex.Web.UI.XGrid.Components.Model

''' <summary>
''' Rules the grid's XML model rests on: each registry keeps its own tags, markup always gets the
''' default data source, a column finds its editor by the abstract editor tag's suffix, and sorting
''' is on unless a column turns it off.
''' </summary>
Public Class XGridRulesTests
    ''' <summary>
    ''' A grid given markup between its tags, as the page parser hands it over.
    ''' </summary>
    Private Class MarkupGrid
        Inherits Grid

        Public Sub New(ByVal markup As String)
            AddParsedSubObject(New System.Web.UI.LiteralControl(markup))
        End Sub
    End Class

    <Fact>
    Public Sub GridAndModelRegistriesKeepTheirOwnTags()
        Assert.Equal("ntb:datasource", ComponentModelRegistry.Registrants(GetType(DataSource)).TagName)
        Assert.Equal("ntb:grid", GridRegistry.Registrants(GetType(GridBase)).TagName)
        Assert.Null(GridRegistry.Registrants(GetType(DataSource)))
        Assert.Null(ComponentModelRegistry.Registrants(GetType(GridBase)))
    End Sub

    <Fact>
    Public Sub MarkupWithoutDataSourcesStillGetsTheDefaultOne()
        Dim g As New MarkupGrid("<ntb:columns/>")
        Assert.NotNull(g.DataSources.PrimaryData)
    End Sub

    <Fact>
    Public Sub ColumnFindsItsEditorByTagSuffixAndSortsByDefault()
        Dim g As New MarkupGrid("<ntb:columns><ntb:textcolumn xdatafld='Id'><ntb:numbereditor/></ntb:textcolumn>" & _
            "<ntb:textcolumn xdatafld='Name' sortenabled='false'/></ntb:columns>")
        Assert.IsType(Of NumberEditor)(g.Columns(0).Editor)
        Assert.True(g.Columns(0).SortEnabled)
        Assert.False(g.Columns(1).SortEnabled)
        Assert.Null(g.Columns(1).Editor)
    End Sub

    <Fact>
    Public Sub ColumnNameWithASpaceBinds()
        Dim t As New System.Data.DataTable()
        t.Columns.Add("First Name")
        t.Rows.Add("Ann")
        Dim ds As DataSource = New MarkupGrid("<ntb:columns/>").DataSources.PrimaryData
        ds.Source = t
        ds.DataBind()
        Assert.Equal(1, ds.Rows.Count)
    End Sub

    <Fact>
    Public Sub ColumnAddedToMarkupColumnsIsAppended()
        Dim g As New MarkupGrid("<ntb:columns><ntb:textcolumn xdatafld='Id'/></ntb:columns>")
        g.Columns.Add(New TextColumn())
        Assert.Equal(2, g.Columns.Count)
    End Sub
End Class
