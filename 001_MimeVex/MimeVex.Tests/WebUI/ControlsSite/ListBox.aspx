<%@ Page %>
<html><body><form id="form1" runat="server">
<mv:ScrollableListBox id="L1" runat="server" Width="120px" Height="60px">
  <asp:ListItem>one</asp:ListItem><asp:ListItem>two</asp:ListItem><asp:ListItem>three</asp:ListItem>
</mv:ScrollableListBox>
</form></body></html>
