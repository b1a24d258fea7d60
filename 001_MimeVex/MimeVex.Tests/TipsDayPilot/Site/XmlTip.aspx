<%@ Page Language="C#" %>
<%@ Import Namespace="MimeVex.Web.UI.RichHelpTipControl" %>
<script runat="server">
    void Tip_HelpException(object sender, RichHelpTipExceptionEventArgs e) { Result.Text += "Exception:" + e.Message + ";"; }
</script>
<html><body><form id="form1" runat="server">
<x:RichHelpTip id="XmlTip" runat="server" OnHelpException="Tip_HelpException" />
<x:RichHelpTip id="BadTip" runat="server" OnHelpException="Tip_HelpException" />
<x:RichHelpTip id="OwnXsl" runat="server" XslFileUrl="~/missing.xslt" OnHelpException="Tip_HelpException" />
<div id="result"><asp:Literal id="Result" runat="server" /></div>
</form></body></html>
