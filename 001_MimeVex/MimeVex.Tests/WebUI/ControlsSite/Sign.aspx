<%@ Page Inherits="MimeVex.Tests.SignPage" %>
<html><body><form id="form1" runat="server">
<mv:SignName id="S1" runat="server" DisplayMode="Edit" SignatureWidth="100" SignatureHeight="40" />
<asp:Label id="Log" runat="server" EnableViewState="false" />
</form></body></html>
