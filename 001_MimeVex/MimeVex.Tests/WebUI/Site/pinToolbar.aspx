<%@ Page Language="C#" %>
<%@ Import Namespace="MimeVex.Web.UI.pinToolbar" %>
<script runat="server">
// Each server event of the toolbar writes "Event:item=state" into the log.
void Log(string name, object sender) {
    string state = "";
    if (sender is CheckButton) state = ((CheckButton)sender).Selected.ToString();
    else if (sender is ColorButton) state = ((ColorButton)sender).Color;
    else if (sender is PopupButton) state = ((PopupButton)sender).Value;
    else if (sender is MimeVex.Web.UI.pinToolbar.TextBox) state = ((MimeVex.Web.UI.pinToolbar.TextBox)sender).Text;
    else if (sender is MenuButton) { MimeVex.Web.UI.pinToolbar.ListItem li = ((MenuButton)sender).GetSelectedItem(); state = li == null ? "" : li.Id; }
    else if (sender is MimeVex.Web.UI.pinToolbar.DropDownList) { MimeVex.Web.UI.pinToolbar.ListItem li = ((MimeVex.Web.UI.pinToolbar.DropDownList)sender).GetSelectedItem(); state = li == null ? "" : li.Id; }
    log.Text += name + ":" + ((ToolbarObject)sender).Id + "=" + state + ";";
}
void pt_ButtonClick(object sender, EventArgs e) { Log("ButtonClick", sender); }
void pt_ItemChanged(object sender, EventArgs e) { Log("ItemChanged", sender); }
void pt_PopupAction(object sender, EventArgs e) { Log("PopupAction", sender); }
void pt_ColorChange(object sender, EventArgs e) { Log("ColorChange", sender); }
void pt_TextEntered(object sender, EventArgs e) { Log("TextEntered", sender); }
</script>
<html>
<body>
<form id="form1" runat="server">
<pin:pinToolbar id="pt" runat="server" Width="700" Height="40" AutoPostBack="true"
    OnButtonClick="pt_ButtonClick" OnItemChanged="pt_ItemChanged" OnPopupAction="pt_PopupAction"
    OnColorChange="pt_ColorChange" OnTextEntered="pt_TextEntered">
  <pin:Toolbar Border="true">
    <pin:Button Id="bold" Text="Bold" ToolTip="Bold" />
    <pin:CheckButton Id="italic" Text="Italic" />
    <pin:ColorButton Id="color" Color="#ff0000" />
    <pin:MenuButton Id="size" Text="Size">
      <pin:ListItem Id="small" Text="Small" />
      <pin:ListItem Id="large" Text="Large" />
    </pin:MenuButton>
    <pin:PopupButton Id="pick" Text="Pick" />
    <pin:Separator />
    <pin:Label Text="Find:" />
    <pin:TextBox Id="find" Width="80" />
    <pin:DropDownList Id="font">
      <pin:ListItem Id="arial" Text="Arial" />
      <pin:ListItem Id="courier" Text="Courier" Selected="true" />
    </pin:DropDownList>
  </pin:Toolbar>
</pin:pinToolbar>
<div id="log"><asp:Literal id="log" runat="server" /></div>
</form>
<script>
// Browser test: "#italic" clicks the check button in the toolbar's frame once it is built.
var pinTest = window.toolbarCreatept;
window.toolbarCreatept = function (objToolbars, id) {
  pinTest(objToolbars, id);
  if (location.hash == '#italic') setTimeout(function () { frames['pt'].document.querySelectorAll('button')[1].click(); }, 0);
};
</script>
</body>
</html>
