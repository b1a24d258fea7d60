<%@ Page Language="C#" %>
<%@ Register TagPrefix="demo" TagName="header" Src="~/Demos/common/controls/demo_header.ascx" %>
<%@ Register TagPrefix="demo" TagName="top" Src="~/Demos/common/controls/demo_top.ascx" %>
<%@ Register TagPrefix="demo" TagName="menu" Src="~/Demos/common/controls/demo_menu.ascx" %>
<%@ Register TagPrefix="demo" TagName="container" Src="~/Demos/common/controls/demo_container.ascx" %>
<%@ Register TagPrefix="demo" TagName="about" Src="~/Demos/common/controls/demo_about.ascx" %>
<%@ Register TagPrefix="demo" TagName="footer" Src="~/Demos/common/controls/demo_footer.ascx" %>
<!DOCTYPE html>
<html>
<head>
  <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
  <title>MimeVex Live Demos</title>
</head>
<body>
  <form id="form1" runat="server">
    <demo:header runat="server" />
    <demo:top runat="server" />
    <demo:menu runat="server" />
    <demo:container runat="server" Title="MimeVex Live Demos" SiteMapFile="grid.xml" ProductLogo="grid_logo.gif" DemoName="Grid" />
    <p><a href="NPOI/_Default.aspx">Hierarchical Grid</a></p>
    <demo:about runat="server" AboutFile="~/about.inc" />
    <demo:footer runat="server" />
  </form>
</body>
</html>
