<%@ Page Language="C#" %>
<script runat="server">
    void Tip2_Show(object sender, EventArgs e) { Result.Text += "Shown;"; }
</script>
<html><body><form id="form1" runat="server">
<x:RichHelpTip id="Tip2" runat="server" UseConfig="false" AutoPostBack="true" HelpDisplayType="Div" Title="Later" Text="Built on demand." OnShowHelpTip="Tip2_Show" />
<div id="result"><asp:Literal id="Result" runat="server" /></div>
</form></body></html>
