<%@ Page Language="C#" %>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox1" runat="server" TextMode="MultiLine" />
<rs:RapidSpellWebLauncher ID="L1" runat="server" RSMultipleID="M1" TextComponentName="TextBox1" RapidSpellWebPage="Checker.aspx" UserDictionaryFile="" />
<asp:TextBox ID="TextBox2" runat="server" />
<rs:RapidSpellWInline ID="I1" runat="server" RSMultipleID="M1" TextComponentID="TextBox2" RapidSpellWInlineHelperPage="Helper.aspx" />
<rs:RapidSpellWInlineTextBox ID="IB1" runat="server" />
<rs:RapidSpellWebMultiple ID="M1" runat="server" RapidSpellWebLaunchers="L1,I1" />
</form>
</body></html>
