<%@ Page Inherits="MimeVex.Tests.NavigatorsPage" %>
<html><body><form id="form1" runat="server">
<asp:DataGrid id="Grid1" runat="server" AllowPaging="true" PageSize="2" PagerStyle-Visible="false" />
<mv:DataGridNavigator id="Nav1" runat="server" DataGridName="Grid1" />
<asp:GridView id="View1" runat="server" AllowPaging="true" PageSize="2" PagerSettings-Visible="false" />
<mv:GridViewNavigator id="Nav2" runat="server" GridViewName="View1" />
<mv:ClientTimer id="Timer1" runat="server" />
<asp:Label id="Log" runat="server" EnableViewState="false" />
</form></body></html>
