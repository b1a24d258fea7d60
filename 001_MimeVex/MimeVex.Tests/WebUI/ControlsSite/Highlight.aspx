<%@ Page %>
<html><body><form id="form1" runat="server">
<mv:Highlight id="H1" runat="server" Syntax="VB" codePatch="sample.vb.txt" />
</form></body></html>
