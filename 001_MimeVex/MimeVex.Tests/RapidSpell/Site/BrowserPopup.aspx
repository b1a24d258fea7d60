<%@ Page Language="C#" %>
<html><body>
<form id="f1" runat="server">
<asp:TextBox ID="TextBox1" runat="server" Text="This sentense has teh error and teh other." />
<rs:RapidSpellWebLauncher ID="L1" runat="server" TextComponentName="TextBox1" RapidSpellWebPage="Checker.aspx" />
</form>
<pre id="result"></pre>
<script type="text/javascript">
// Drives the popup check: Change on the first error, Change All on the next, which finishes;
// the steps are written to #result.
var steps = [];
function log(s) { steps.push(s); document.getElementById('result').textContent = steps.join('\n'); }
function when(test, then) { var t = setInterval(function () { if (test()) { clearInterval(t); then(); } }, 50); }
setTimeout(function () {
    popUpCheckSpellingL1('rsTCIntL1');
    var w = window.open('', 'rspellwin');
    when(function () { return w.badWords && w.document.readyState == 'complete'; }, function () {
        w.alert = function (m) { log('alert ' + m); };
        log('errors ' + w.badWords.length + ' ' + w.badWords[0].text + ':' + w.badWords[0].suggestions[0]);
        w.change();
        w.changeAll();
        when(function () { return w.closed || document.getElementById('TextBox1').value.indexOf('teh') < 0; }, function () {
            log('text ' + document.getElementById('TextBox1').value);
        });
    });
}, 100);
</script>
</body></html>
