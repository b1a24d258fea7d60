<%@ Page Language="C#" %>
<html><body><form id="form1" runat="server">
<dp:DayPilotMenu id="Menu1" runat="server" ClientObjectName="menu1" MenuTitle="Event" ZIndex="20">
  <dp:MenuItem Text="Open" Action="NavigateUrl" NavigateUrl="~/open.aspx" NavigateUrlTarget="_blank" />
  <dp:MenuItem Text="Say" Action="JavaScript" Command="say" JavaScript="document.getElementById('said').innerHTML = command + ':' + e.name" />
  <dp:MenuItem Text="-" />
  <dp:MenuItem Text="Delete" Action="PostBack" Command="delete" ToolTip="Remove it" />
  <dp:MenuItem Text="Refresh" Action="CallBack" Command="refresh" />
</dp:DayPilotMenu>
</form></body></html>
