<%@ Page Inherits="MimeVex.Tests.ExGridPage" %>
<html><body><form id="form1" runat="server">
<mv:ExDataGrid id="g" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:BoundColumn DataField="Name" HeaderText="Name" />
    <mv:ExColumnExpand DataField="City" HeaderText="City" ExGroupName="grp" />
    <mv:ExColumn DataField="Zip" HeaderText="Zip" ExGroupName="grp" />
  </Columns>
</mv:ExDataGrid>
<asp:Label id="Log" runat="server" EnableViewState="false" />
</form></body></html>
