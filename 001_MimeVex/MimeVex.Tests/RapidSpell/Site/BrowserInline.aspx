<%@ Page Language="C#" %>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox2" runat="server" Text="Helo there, teh end teh" />
<rs:RapidSpellWInline ID="I1" runat="server" TextComponentID="TextBox2" RapidSpellWInlineHelperPage="Helper.aspx" ShowChangeAllItem="True" />
</form>
<pre id="result"></pre>
<script type="text/javascript">
// Drives the inline check: "Hello" from the first error's menu, then "All" on the next error's
// first suggestion, which ends the check; the steps are written to #result.
var steps = [];
function log(s) { steps.push(s); document.getElementById('result').textContent = steps.join('\n'); }
function when(test, then) { var t = setInterval(function () { if (test()) { clearInterval(t); then(); } }, 50); }
function spans() { return document.getElementById('TextBox2_D').getElementsByClassName('rs_err_hl'); }
window.alert = function (m) { log('alert ' + m); };
setTimeout(function () {
    I1_SpellChecker.OnSpellButtonClicked();
    when(function () { return I1_SpellChecker.state == 'overlay'; }, function () {
        log('errors ' + spans().length);
        spans()[0].dispatchEvent(new MouseEvent('mouseup', { bubbles: true }));
        var items = rsw_menu.getElementsByClassName('rs_menu_sugg');
        for (var i = 0; i < items.length; i++) if (items[i].firstChild.nodeValue == 'Hello') items[i].dispatchEvent(new MouseEvent('mousedown', { bubbles: true }));
        spans()[0].dispatchEvent(new MouseEvent('mouseup', { bubbles: true }));
        rsw_menu.getElementsByClassName('rs_menu_all')[0].dispatchEvent(new MouseEvent('mousedown', { bubbles: true }));
        log('state ' + I1_SpellChecker.state);
        log('text ' + document.getElementById('TextBox2').value);
    });
}, 100);
</script>
</body></html>
