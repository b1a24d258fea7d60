<%@ Page Language="C#" %>
<script runat="server">
protected void Page_Load(object sender, EventArgs e) { if (IsPostBack) { Validate(); Result.Text = "valid=" + IsValid; } }
</script>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox1" runat="server" />
<rs:RapidSpellWebLauncher ID="L1" runat="server" TextComponentName="TextBox1" RapidSpellWebPage="Checker.aspx" Validator="True" />
<asp:Label ID="Result" runat="server" />
</form>
</body></html>
