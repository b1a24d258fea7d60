<%@ Page Language="C#" %>
<script runat="server">
protected void Page_Load(object sender, EventArgs e) { if (IsPostBack) { Validate(); Result.Text = "valid=" + IsValid; } }
protected void L1_Finish(object sender, EventArgs e) { Result.Text += " finished"; }
</script>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox1" runat="server" />
<rs:RapidSpellWebLauncher ID="L1" runat="server" TextComponentName="TextBox1" RapidSpellWebPage="Checker.aspx" Validator="True" PostBackOnFinish="True" OnFinish="L1_Finish" />
<asp:Label ID="Result" runat="server" />
</form>
</body></html>
