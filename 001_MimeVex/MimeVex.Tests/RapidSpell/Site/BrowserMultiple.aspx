<%@ Page Language="C#" %>
<script runat="server">
void M1_Finish(object sender, EventArgs e) { Result.Text = "finish " + TextBoxA.Text + "|" + TextBoxB.Text; }
</script>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBoxA" runat="server" Text="Teh first box is wrongg." />
<rs:RapidSpellWebLauncher ID="LA" runat="server" RSMultipleID="M1" TextComponentName="TextBoxA" RapidSpellWebPage="Checker.aspx" />
<asp:TextBox ID="TextBoxB" runat="server" Text="The secnd box too." />
<rs:RapidSpellWebLauncher ID="LB" runat="server" RSMultipleID="M1" TextComponentName="TextBoxB" RapidSpellWebPage="Checker.aspx" />
<rs:RapidSpellWebMultiple ID="M1" runat="server" RapidSpellWebLaunchers="LA,LB" PostBackOnFinish="True" OnFinish="M1_Finish" />
</form>
<pre id="result"><asp:Literal ID="Result" runat="server" /></pre>
<% if (!IsPostBack) { %>
<script type="text/javascript">
// Drives the multiple with its default settings: each error the checker window shows is
// changed to its first suggestion until Finish posts the page back with both texts.
window.alert = function () {};
setTimeout(function () {
    M1_RunSpellCheck(true);
    var w = window.open('', 'rspellwin');
    setInterval(function () {
        if (w.closed || !w.badWords || w.document.readyState != 'complete' || w.currentWordIndex >= w.badWords.length) return;
        w.alert = function () {};
        w.change();
    }, 200);
}, 100);
</script>
<% } %>
</body></html>
