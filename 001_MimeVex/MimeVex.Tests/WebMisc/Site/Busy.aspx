<%@ Page Language="C#" %>
<html><body><form id="f" runat="server">
<mvb:BusyBox ID="busy" runat="server" Title="Saving" Text="Please wait" ShowBehavior="OnPostBackOnly" Position="Dock" Dock="Bottom" Ease="BackOut" ImageTemplate="Clock" />
<mvb:BusyBoxButton ID="save" runat="server" Text="Save" BusyBoxToShow="busy" />
<mvb:BusyBoxPanel ID="panel" runat="server" BusyBoxToShow="busy" ShowEvent="ondblclick">area</mvb:BusyBoxPanel>
</form></body></html>
