<%@ Page Language="C#" %>
<%@ Import Namespace="MimeVex.Web.UI.RichHelpTipControl" %>
<script runat="server">
    void Tip1_Response(object sender, ResponseEventArgs e) { Result.Text += "Response:" + e.Response + ";"; }
    void Tip1_HelpException(object sender, RichHelpTipExceptionEventArgs e) { Result.Text += "Exception:" + e.Message + ";"; }
</script>
<html><body><form id="form1" runat="server">
<asp:TextBox id="Name" runat="server" />
<asp:Panel id="Box" runat="server">
<x:RichHelpTip id="Tip1" runat="server" UseConfig="false" Title="Name help" Text="Type your full name."
    ControlToHelp="Name" AutoDisplayEnabled="true" F1KeyDisplay="true" CloseButtonType="Link" CloseButtonText="Close"
    WindowFeatures="resizable,scrollbars" OnResponse="Tip1_Response" OnHelpException="Tip1_HelpException">
  <Links><x:Link LinkUrl="more.aspx" LinkText="More" /></Links>
  <Images><x:HelpImage ImageUrl="img/name.gif" Alternate="Name field" /></Images>
</x:RichHelpTip>
</asp:Panel>
<div id="result"><asp:Literal id="Result" runat="server" /></div>
</form></body></html>
