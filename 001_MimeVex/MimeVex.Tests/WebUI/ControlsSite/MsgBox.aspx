<%@ Page Inherits="MimeVex.Tests.MsgBoxPage" %>
<html><body><form id="form1" runat="server">
<mv:MessageBox id="MB1" runat="server" Width="300" Height="120" />
<asp:LinkButton id="Ask" runat="server" Text="Ask" />
<asp:Label id="Log" runat="server" EnableViewState="false" />
</form></body></html>
