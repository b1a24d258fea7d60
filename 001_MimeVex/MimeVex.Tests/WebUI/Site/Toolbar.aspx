<%@ Page Language="C#" %>
<html>
<body>
<form id="form1" runat="server">
<tb:Toolbar id="bar" runat="server">
  <tb:ToolbarLabel id="name" Text="Name:" />
  <tb:ToolbarTextBox id="text" Text="abc" />
  <tb:ToolbarSeparator id="sep" />
  <tb:ToolbarLabel id="off" Text="Off" Enabled="false" RenderDisabled="false" />
</tb:Toolbar>
</form>
</body>
</html>
