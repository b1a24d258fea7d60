<%@ Page Language="C#" %>
<%@ Import Namespace="System.Data" %>
<script runat="server">
void cb_GetPage(object sender, MimeVex.Web.UI.zalvalin.ComboGetPageEventArgs e) {
    DataTable t = new DataTable();
    t.Columns.Add("Id", typeof(int));
    t.Columns.Add("Name", typeof(string));
    string[] names = { "Ann", "Bob", "Cid" };
    for (int i = e.StartingRecordIndex; i < names.Length && i < e.StartingRecordIndex + e.PageSize; i++) t.Rows.Add(i + 1, names[i]);
    e.NextPage = t;
}
</script>
<html>
<body>
<form id="form1" runat="server">
<zv:Combo id="cb" runat="server" PageSize="2" OnGetPage="cb_GetPage">
  <ComboButton Width="20" CSSClassName="btn" />
  <ListColumnDefinitionItems>
    <zv:ListColumnDefinition DataFieldName="Id" HeaderLabel="No." Width="30" />
    <zv:ListColumnDefinition DataFieldName="Name" HeaderLabel="Name" />
  </ListColumnDefinitionItems>
</zv:Combo>
</form>
</body>
</html>
