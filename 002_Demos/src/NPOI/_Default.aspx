<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="_Default.aspx.cs" Inherits="NPOI._Default" %>
<%@ Register TagPrefix="demo" TagName="header" Src="~/Demos/common/controls/demo_header.ascx" %>
<%@ Register TagPrefix="demo" TagName="top" Src="~/Demos/common/controls/demo_top.ascx" %>
<%@ Register TagPrefix="demo" TagName="menu" Src="~/Demos/common/controls/demo_menu.ascx" %>
<%@ Register TagPrefix="demo" TagName="container" Src="~/Demos/common/controls/demo_container.ascx" %>
<%@ Register TagPrefix="demo" TagName="bottom" Src="~/Demos/common/controls/demo_bottom.ascx" %>
<%@ Register TagPrefix="demo" TagName="footer" Src="~/Demos/common/controls/demo_footer.ascx" %>
<!DOCTYPE html>
<html>
<head>
  <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
  <title>Hierarchical Grid</title>
</head>
<body>
  <form id="form1" runat="server">
    <demo:header runat="server" />
    <demo:top runat="server" />
    <demo:menu runat="server" />
    <demo:container runat="server" Title="Hierarchical Grid" SiteMapFile="grid.xml" ProductLogo="grid_logo.gif" DemoName="Grid" />
    <mv:Grid ID="Grid1" runat="server" PageSize="2">
      <Levels>
        <mv:GridLevel DataKeyField="ChildId">
          <Columns>
            <mv:GridColumn DataField="ChildId" HeadingText="Id" />
            <mv:GridColumn DataField="UserName" HeadingText="Name" />
            <mv:GridColumn DataField="Department" HeadingText="Department" />
            <mv:GridColumn DataField="IsWork" HeadingText="At work" />
          </Columns>
        </mv:GridLevel>
      </Levels>
    </mv:Grid>
    <demo:bottom runat="server" />
    <demo:footer runat="server" />
  </form>
</body>
</html>
