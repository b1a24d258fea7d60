<%@ Page Language="C#" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="MimeVex.Web.UI.XGrid" %>
<%@ Import Namespace="MimeVex.Web.UI.XGrid.Components.Grid" %>
<%@ Import Namespace="MimeVex.Web.UI.XGrid.Components.Model" %>
<script runat="server">
// The people table: the grid's data, and where a save writes the edits back.
static DataTable people;

static DataTable People() {
    if (people == null) {
        people = new DataTable();
        people.Columns.Add("Id", typeof(int));
        people.Columns.Add("Name", typeof(string));
        string[] names = { "Ann", "Bob", "Cid", "Dee", "Eve" };
        for (int i = 0; i < names.Length; i++) people.Rows.Add(i + 1, names[i]);
    }
    return people;
}

void g_GetData(object sender, GetEventArgs e) {
    DataView view = new DataView(People());
    if (e.Sort != null) view.Sort = e.Sort.SortField + (e.Sort.SortOrder == MimeVex.Web.UI.XGrid.Components.Grid.SortOrder.Desc ? " DESC" : " ASC");
    DataTable page = People().Clone();
    for (int i = e.StartingRecordIndex; i < view.Count && i < e.StartingRecordIndex + e.NumRowsRequested; i++)
        page.ImportRow(view[i].Row);
    e.DataSource = page;
}

void g_SaveData(object sender, GridSaveEventArgs e) {
    Rows rows = ((Grid)sender).DataSources.PrimaryData.Rows;
    for (int i = 0; i < rows.Count; i++) {
        Row row = rows[i];
        if (row.EditAction == UpdateAction.UPDATE)
            People().Select("Id = " + int.Parse(row[0]))[0]["Name"] = row[1];
    }
}
</script>
<html>
<body>
<form id="form1" runat="server">
<ntb:grid id="g" runat="server" OnGetData="g_GetData" OnSaveData="g_SaveData" RowsPerPage="2" Width="400" Height="200">
  <ntb:columns>
    <ntb:textcolumn label="Id" xdatafld="Id" editable="false"></ntb:textcolumn>
    <ntb:textcolumn label="Name" xdatafld="Name"></ntb:textcolumn>
  </ntb:columns>
</ntb:grid>
</form>
<script>
// Browser test steps named in the URL's hash: "next" pages on, "edit" renames Bob and saves.
window.addEventListener('load', function () {
  var grid = document.getElementById('g_grid');
  if (location.hash == '#next') grid.querySelector('button.next').click();
  if (location.hash == '#edit') {
    var cell = grid.querySelectorAll('tbody tr')[1].cells[1];
    cell.click();
    cell.firstChild.value = 'Bobby';
    cell.firstChild.blur();
    grid.querySelector('button.save').click();
  }
});
</script>
</body>
</html>
