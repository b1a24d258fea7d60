<%@ Page Language="C#" Inherits="MimeVex.Tests.WebMisc.PlayerPage" %>
<html><body><div id="host"><mvm:WebPlayer ID="player" runat="server" Width="320" Height="240" /></div></body></html>
