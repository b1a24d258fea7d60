Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' Handlers receive the expanded item and set the event args' DataSource to that item's child
    ''' rows; BindChildren raises this once for each expanded item on the current page and for each
    ''' expanded item below them.
    ''' </summary>
    Public Delegate Sub GridNeedChildDataSourceEventHandler(ByVal sender As Object, ByVal e As GridNeedChildDataSourceEventArgs)
    ''' <summary>
    ''' Carries the zero-based N from "page:N"; the grid never changes CurrentPageIndex itself, so a
    ''' handler must store it before the rebind.
    ''' </summary>
    Public Delegate Sub GridPageIndexChangedEventHandler(ByVal sender As Object, ByVal e As GridPageIndexChangedEventArgs)
    ''' <summary>
    ''' Carries the toggled sort expression; as with paging, Sort is left unchanged unless a handler
    ''' assigns it.
    ''' </summary>
    Public Delegate Sub GridSortCommandEventHandler(ByVal sender As Object, ByVal e As GridSortCommandEventArgs)

    ''' <summary>
    ''' A hierarchical grid. The data source is not kept between requests: on a postback the grid
    ''' raises NeedDataSource and then NeedRebind, once, after its own command event and before
    ''' Render. Child rows of an expanded row are asked for through NeedChildDataSource. Page index,
    ''' sort expression and the expanded rows (by the DataKeyField values along their path) are
    ''' kept in ViewState.
    ''' Postback arguments: "page:N", "sort:Field", "expand:path", "collapse:path".
    ''' </summary>
    <ToolboxData("<{0}:Grid runat=server></{0}:Grid>"), ParseChildren(True), PersistChildren(False)> _
    Public Class Grid
        Inherits WebControl
        Implements IPostBackEventHandler

        ''' <summary>
        ''' Raised right after NeedDataSource. If no handler calls DataBind, Render works from an
        ''' empty Items and a PageCount of 0, so the table and pager show no rows or links.
        ''' </summary>
        Public Event NeedRebind As EventHandler
        Public Event NeedDataSource As EventHandler
        Public Event NeedChildDataSource As GridNeedChildDataSourceEventHandler
        Public Event PageIndexChanged As GridPageIndexChangedEventHandler
        Public Event SortCommand As GridSortCommandEventHandler

        ''' <summary>
        ''' Lives only for the current request, so it must be set again on each postback before
        ''' DataBind.
        ''' </summary>
        Private _dataSource As Object
        Private _levels As New GridLevelCollection
        Private _items As New GridItemCollection
        ''' <summary>
        ''' Set by DataBind and read by the pager; it stays 0 until the grid is bound.
        ''' </summary>
        Private _pageCount As Integer
        ''' <summary>
        ''' Lets OnPreRender skip its own rebind when the page has already called DataBind during
        ''' this request.
        ''' </summary>
        Private _bound As Boolean
        ''' <summary>
        ''' Guards RaiseRebind, which both RaisePostBackEvent and OnPreRender may call within one
        ''' request.
        ''' </summary>
        Private _rebindRaised As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Table)
        End Sub

#Region "Properties"
        ''' <summary>
        ''' A DataTable, DataView or IEnumerable of rows; read by DataBind, not kept.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DataSource() As Object
            Get
                Return _dataSource
            End Get
            Set(ByVal Value As Object)
                _dataSource = Value
            End Set
        End Property

        <DefaultValue(0)> _
        Public Property CurrentPageIndex() As Integer
            Get
                Dim o As Object = ViewState("CurrentPageIndex")
                If o Is Nothing Then Return 0
                Return CInt(o)
            End Get
            Set(ByVal Value As Integer)
                ViewState("CurrentPageIndex") = Value
            End Set
        End Property

        ''' <summary>
        ''' "Field", "Field ASC" or "Field DESC".
        ''' </summary>
        <DefaultValue("")> _
        Public Property Sort() As String
            Get
                Dim o As Object = ViewState("Sort")
                If o Is Nothing Then Return ""
                Return CStr(o)
            End Get
            Set(ByVal Value As String)
                ViewState("Sort") = Value
            End Set
        End Property

        ''' <summary>
        ''' Rows a page of the top level; 0 shows all rows on one page.
        ''' </summary>
        <DefaultValue(20)> _
        Public Property PageSize() As Integer
            Get
                ' A missing ViewState entry gives 20; DataBind treats 0 or any negative value as
                ' one page holding every row.
                Dim o As Object = ViewState("PageSize")
                If o Is Nothing Then Return 20
                Return CInt(o)
            End Get
            Set(ByVal Value As Integer)
                ViewState("PageSize") = Value
            End Set
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Levels() As GridLevelCollection
            Get
                Return _levels
            End Get
        End Property

        ''' <summary>
        ''' The top-level items of the current page, as the last DataBind built them.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Items() As GridItemCollection
            Get
                Return _items
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property PageCount() As Integer
            Get
                Return _pageCount
            End Get
        End Property

        ''' <summary>
        ''' Keys of the expanded items; ViewState keeps them as a String array.
        ''' </summary>
        Private Property ExpandedKeys() As ArrayList
            Get
                ' The getter always returns a new list, so changes only last when the list is
                ' assigned back through the setter, as RaisePostBackEvent does.
                Dim o As String() = CType(ViewState("Expanded"), String())
                If o Is Nothing Then Return New ArrayList
                Return New ArrayList(o)
            End Get
            Set(ByVal Value As ArrayList)
                ' ToArray with the String type requires every element to be a String.
                ViewState("Expanded") = CType(Value.ToArray(GetType(String)), String())
            End Set
        End Property
#End Region

#Region "Postback"
        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' The argument is split at the first colon only, so "expand:3/7" gives the key "3/7"
            ' and later colons stay in the key. With no colon, IndexOf gives -1 and Substring(0,
            ' -1) throws.
            Dim i As Integer = eventArgument.IndexOf(":"c)
            Dim command As String = eventArgument.Substring(0, i)
            Dim arg As String = eventArgument.Substring(i + 1)
            Select Case command
                Case "page"
                    ' Integer.Parse throws when the text after "page:" is not a number.
                    RaiseEvent PageIndexChanged(Me, New GridPageIndexChangedEventArgs(Integer.Parse(arg)))
                Case "sort"
                    ' The sort toggles on the current expression, compared without regard to case.
                    ' With Sort "Name" or "name asc", clicking Name gives "Name DESC"; with "Name
                    ' DESC" or another field, it gives "Name ASC".
                    Dim expression As String = arg & " ASC"
                    If String.Compare(Sort, arg, True) = 0 OrElse String.Compare(Sort, arg & " ASC", True) = 0 Then
                        expression = arg & " DESC"
                    End If
                    RaiseEvent SortCommand(Me, New GridSortCommandEventArgs(expression))
                Case "expand"
                    Dim keys As ArrayList = ExpandedKeys
                    ' Keeps the list free of duplicates.
                    If Not keys.Contains(arg) Then keys.Add(arg)
                    ExpandedKeys = keys
                Case "collapse"
                    Dim keys As ArrayList = ExpandedKeys
                    ' Removing a key that is absent does nothing. Keys of descendants such as
                    ' "3/7" stay, so they open again when "3" is re-expanded.
                    keys.Remove(arg)
                    ExpandedKeys = keys
            End Select
            ' Every command, including one no Case matches, ends with a request for data and a
            ' rebind.
            RaiseRebind()
        End Sub

        ''' <summary>
        ''' Asks the page for the data and a rebind, at most once a request.
        ''' </summary>
        Private Sub RaiseRebind()
            ' The control instance lives for one request, so this flag limits the two events to
            ' once per request.
            If _rebindRaised Then Return
            _rebindRaised = True
            RaiseEvent NeedDataSource(Me, EventArgs.Empty)
            RaiseEvent NeedRebind(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing Then
                ' On a postback that did not rebind through a command, or whose handlers did not
                ' bind, the grid asks for data here because the data source is not kept between
                ' requests. A first request is left to the page to bind.
                If Page.IsPostBack AndAlso Not _bound Then RaiseRebind()
                ' The return value is dropped. The call is made so the page emits the postback
                ' script that the grid's links call.
                Page.ClientScript.GetPostBackEventReference(Me, "")
            End If
        End Sub
#End Region

#Region "Binding"
        Public Overrides Sub DataBind()
            ' Only the DataBinding event is raised; MyBase.DataBind is not called, so child
            ' controls are not bound here.
            OnDataBinding(EventArgs.Empty)
            _bound = True
            _items = New GridItemCollection
            ' Builds every top-level row before paging, so sorting covers the whole data set.
            ' Parent key "" leaves top-level keys as bare key values.
            Dim all As GridItemCollection = BuildItems(_dataSource, 0, "")

            ' Sort the top level
            Dim sortField As String = Sort.Trim()
            Dim desc As Boolean = False
            ' Example: "Name DESC" gives field "Name" and desc True; " DESC" is five characters
            ' and " ASC" four. A bare "Name" sorts ascending.
            If sortField.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
                desc = True
                sortField = sortField.Substring(0, sortField.Length - 5).Trim()
            ElseIf sortField.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) Then
                sortField = sortField.Substring(0, sortField.Length - 4).Trim()
            End If
            If sortField <> "" AndAlso all.Count > 0 Then
                ' The first row serves as a sample from which FindColumn can make a column when
                ' the level declares none. Only the top level is sorted; child rows keep their
                ' source order.
                all.Sort(FindColumn(0, sortField, CType(all(0), GridItem)), desc)
            End If

            ' Take the current page; an index past either end shows the nearest page.
            Dim size As Integer = PageSize
            ' Max(…, 1) keeps the size above 0 for an empty source, which avoids dividing by zero
            ' on the next line.
            If size <= 0 Then size = Math.Max(all.Count, 1)
            ' The / operator divides as Double, so 45 rows at size 20 gives Ceiling(2.25) = 3
            ' pages. An empty source still counts as 1 page.
            _pageCount = Math.Max(1, CInt(Math.Ceiling(all.Count / size)))
            ' Clamps the stored index: 7 with 3 pages gives 2, and -1 gives 0.
            Dim pageIndex As Integer = Math.Min(Math.Max(CurrentPageIndex, 0), _pageCount - 1)
            ' Page 2 of 45 rows at size 20 takes indexes 40 to 44; an empty source runs 0 to -1
            ' and adds nothing.
            For i As Integer = pageIndex * size To Math.Min(all.Count, (pageIndex + 1) * size) - 1
                _items.Add(CType(all(i), GridItem))
            Next
            ' Child data is requested only for rows on the shown page.
            BindChildren(_items)
        End Sub

        Private Sub BindChildren(ByVal items As GridItemCollection)
            Dim keys As ArrayList = ExpandedKeys
            For Each item As GridItem In items
                ' Expanded is reset from the ViewState keys on every bind. A row whose child
                ' source comes back Nothing stays expanded, showing "-" with no child table.
                item.Expanded = keys.Contains(item.Key)
                If item.Expanded Then
                    Dim args As New GridNeedChildDataSourceEventArgs(item)
                    RaiseEvent NeedChildDataSource(Me, args)
                    If args.DataSource IsNot Nothing Then
                        ' Child keys extend the parent's path: parent "3" and child key 7 give
                        ' "3/7", which is the form the expand and collapse links carry.
                        For Each child As GridItem In BuildItems(args.DataSource, item.Level + 1, item.Key & "/")
                            item.ChildItems.Add(child)
                        Next
                        BindChildren(item.ChildItems)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' The level that describes rows of the given depth: deeper rows reuse the last level.
        ''' </summary>
        Private Function LevelAt(ByVal depth As Integer) As GridLevel
            If _levels.Count = 0 Then Return Nothing
            ' Depth is clamped to the last level: with 2 levels, depth 4 uses level 1.
            Return _levels(Math.Min(depth, _levels.Count - 1))
        End Function

        Private Function BuildItems(ByVal source As Object, ByVal depth As Integer, ByVal parentKey As String) As GridItemCollection
            Dim result As New GridItemCollection
            ' A DataTable is read through its DefaultView, so it takes the DataRowView path below.
            If TypeOf source Is DataTable Then source = CType(source, DataTable).DefaultView
            If source Is Nothing Then Return result

            Dim names As String() = Nothing
            Dim types As Type() = Nothing
            Dim props As PropertyDescriptorCollection = Nothing
            If TypeOf source Is DataView Then
                Dim table As DataTable = CType(source, DataView).Table
                ReDim names(table.Columns.Count - 1)
                ReDim types(table.Columns.Count - 1)
                For i As Integer = 0 To names.Length - 1
                    names(i) = table.Columns(i).ColumnName
                    types(i) = table.Columns(i).DataType
                Next
            End If

            Dim level As GridLevel = LevelAt(depth)
            ' Any other source that is not IEnumerable makes this cast throw InvalidCastException.
            For Each row As Object In CType(source, IEnumerable)
                Dim values As Object()
                If TypeOf row Is DataRowView Then
                    values = CType(row, DataRowView).Row.ItemArray
                Else
                    If props Is Nothing Then
                        ' Property descriptors come from the first non-DataRowView row and are
                        ' reused for later rows, so rows are expected to share one shape.
                        props = TypeDescriptor.GetProperties(row)
                        ReDim names(props.Count - 1)
                        ReDim types(props.Count - 1)
                        For i As Integer = 0 To props.Count - 1
                            names(i) = props(i).Name
                            types(i) = props(i).PropertyType
                        Next
                    End If
                    ReDim values(props.Count - 1)
                    For i As Integer = 0 To props.Count - 1
                        values(i) = props(i).GetValue(row)
                    Next
                End If
                For i As Integer = 0 To values.Length - 1
                    ' DBNull becomes Nothing, so cells render empty and FindColumn keeps the
                    ' String DataType.
                    If values(i) Is DBNull.Value Then values(i) = Nothing
                Next
                Dim item As New GridItem(values, names, depth, row)
                Dim keyIndex As Integer = 0
                ' With no level or no DataKeyField, keyIndex stays 0 and the first value is the
                ' key. A DataKeyField not found gives -1, and the row's position (0, 1, 2…)
                ' becomes the key.
                If level IsNot Nothing AndAlso level.DataKeyField <> "" Then keyIndex = item.IndexOfName(level.DataKeyField)
                ' Example: DataKeyField "Id" with value 42 under parent "3/" gives the key "3/42".
                item.Key = parentKey & Convert.ToString(If(keyIndex < 0, result.Count, item(keyIndex)))
                result.Add(item)
            Next

            ' Declared columns get their index and type from this source's names on every bind,
            ' matched without regard to case; an unmatched field gets -1 and keeps its DataType.
            ' An empty non-DataView source leaves names Nothing, so the columns keep their earlier
            ' values.
            If names IsNot Nothing AndAlso level IsNot Nothing Then
                For Each column As GridColumn In level.Columns
                    column.ColumnIndex = Array.FindIndex(names, Function(n) String.Compare(n, column.DataField, True) = 0)
                    If column.ColumnIndex >= 0 Then column.DataType = types(column.ColumnIndex)
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' The declared column for the field, or one made for this bind when the level has none.
        ''' </summary>
        Private Function FindColumn(ByVal depth As Integer, ByVal field As String, ByVal sample As GridItem) As GridColumn
            Dim level As GridLevel = LevelAt(depth)
            If level IsNot Nothing Then
                For Each column As GridColumn In level.Columns
                    ' A declared column counts only when the last bind found its field in the
                    ' data.
                    If String.Compare(column.DataField, field, True) = 0 AndAlso column.ColumnIndex >= 0 Then Return column
                Next
            End If
            Dim index As Integer = sample.IndexOfName(field)
            ' A field that is neither declared nor in the data gives Nothing.
            If index < 0 Then Return Nothing
            Dim made As New GridColumn
            made.DataField = field
            made.ColumnIndex = index
            Dim value As Object = sample(index)
            ' A Nothing sample value leaves the made column's default String type.
            If value IsNot Nothing Then made.DataType = value.GetType()
            Return made
        End Function

        ''' <summary>
        ''' The columns shown for items of a level: the declared visible ones, or every value.
        ''' </summary>
        Private Function ShownColumns(ByVal depth As Integer, ByVal sample As GridItem) As ArrayList
            Dim result As New ArrayList
            Dim level As GridLevel = LevelAt(depth)
            ' Declared columns are shown in declaration order, including unmatched ones, whose
            ' cells render empty.
            If level IsNot Nothing AndAlso level.Columns.Count > 0 Then
                For Each column As GridColumn In level.Columns
                    If column.Visible Then result.Add(column)
                Next
            ElseIf sample IsNot Nothing Then
                ' With no declared columns, one column is made per value. Each has no DataField,
                ' so its heading is empty and it never gets a sort link.
                For i As Integer = 0 To sample.ValueCount - 1
                    Dim made As New GridColumn
                    made.ColumnIndex = i
                    made.AllowSorting = False
                    result.Add(made)
                Next
            End If
            Return result
        End Function
#End Region

#Region "Rendering"
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            ' The class "grid" is added only when no CssClass is set.
            If CssClass = "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "grid")
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim sample As GridItem = Nothing
            If _items.Count > 0 Then sample = _items(0)
            Dim columns As ArrayList = ShownColumns(0, sample)
            ' Only the top level gets sort links.
            RenderRows(writer, _items, columns, 0, True)

            ' Pager
            writer.Write("<tr class=""grid-pager""><td colspan=""" & (columns.Count + 1) & """>")
            ' Uses the same clamping as DataBind, so the page shown is the one drawn as plain
            ' text.
            Dim pageIndex As Integer = Math.Min(Math.Max(CurrentPageIndex, 0), _pageCount - 1)
            For i As Integer = 0 To _pageCount - 1
                If i = pageIndex Then
                    writer.Write("<span>" & (i + 1) & "</span> ")
                Else
                    ' Link arguments are zero-based while the text is one-based: the second page
                    ' shows "2" and posts "page:1".
                    writer.Write("<a href=""" & PostBackLink("page:" & i) & """>" & (i + 1) & "</a> ")
                End If
            Next
            writer.Write("</td></tr>")
        End Sub

        Private Sub RenderRows(ByVal writer As HtmlTextWriter, ByVal items As GridItemCollection, ByVal columns As ArrayList, ByVal depth As Integer, ByVal sortable As Boolean)
            ' The empty heading cell sits above the expand and collapse links.
            writer.Write("<tr class=""grid-header""><th></th>")
            For Each column As GridColumn In columns
                Dim heading As String = column.HeadingText
                If heading = "" Then heading = column.DataField
                heading = HttpUtility.HtmlEncode(heading)
                ' A heading becomes a sort link only at the top level, for a column that allows
                ' sorting and has a DataField.
                If sortable AndAlso column.AllowSorting AndAlso column.DataField <> "" Then
                    writer.Write("<th><a href=""" & PostBackLink("sort:" & column.DataField) & """>" & heading & "</a></th>")
                Else
                    writer.Write("<th>" & heading & "</th>")
                End If
            Next
            writer.Write("</tr>")

            For Each item As GridItem In items
                writer.Write("<tr class=""grid-row"">")
                ' Every row gets an expand link, whether or not the page supplies children for it.
                If item.Expanded Then
                    writer.Write("<td><a href=""" & PostBackLink("collapse:" & item.Key) & """>-</a></td>")
                Else
                    writer.Write("<td><a href=""" & PostBackLink("expand:" & item.Key) & """>+</a></td>")
                End If
                For Each column As GridColumn In columns
                    Dim value As Object = Nothing
                    ' ColumnIndex -1 means the data has no such field, so the cell is empty.
                    If column.ColumnIndex >= 0 Then value = item(column.ColumnIndex)
                    writer.Write("<td>" & HttpUtility.HtmlEncode(Convert.ToString(value)) & "</td>")
                Next
                writer.Write("</tr>")
                If item.Expanded AndAlso item.ChildItems.Count > 0 Then
                    Dim childColumns As ArrayList = ShownColumns(depth + 1, item.ChildItems(0))
                    ' The nested table fills every value cell to the right of an empty cell under
                    ' the expand column. Its class carries the child depth, as in "grid-level1".
                    writer.Write("<tr class=""grid-children""><td></td><td colspan=""" & columns.Count & """><table class=""grid-level" & (depth + 1) & """>")
                    ' Child columns come from the child level and its first child; sorting is off
                    ' below the top level.
                    RenderRows(writer, item.ChildItems, childColumns, depth + 1, False)
                    writer.Write("</table></td></tr>")
                End If
            Next
        End Sub

        Private Function PostBackLink(ByVal argument As String) As String
            ' Without a page there is no postback script, so links fall back to "#".
            If Page Is Nothing Then Return "#"
            ' Encoded for the href attribute that every caller puts it in.
            Return HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, argument))
        End Function
#End Region

    End Class
End Namespace
