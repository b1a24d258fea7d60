<%@ Page Language="C#" Inherits="MimeVex.Tests.WebMisc.LinkPage" %>
<html><body><form id="f" runat="server"><mvh:MuddledHyperlink ID="link" runat="server" Text="mail me" /></form></body></html>
