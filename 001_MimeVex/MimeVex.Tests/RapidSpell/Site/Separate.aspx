<%@ Page Language="C#" %>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox1" runat="server" TextMode="MultiLine" />
<rs:RapidSpellWebLauncher ID="S1" runat="server" Mode="separate" TextComponentName="f1.TextBox1" RapidSpellWebPage="Checker.aspx" CallBack="Done.aspx" />
</form>
</body></html>
