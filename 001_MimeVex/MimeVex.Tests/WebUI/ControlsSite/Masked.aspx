<%@ Page Inherits="MimeVex.Tests.MaskedPage" %>
<html><body><form id="form1" runat="server">
<mv:MaskedTextBox id="Phone" runat="server" onfocus="this.select();" Mask="(999) 999-9999" AutoFillMask="true" IsRequired="true" ValidationExpression="^\(\d{3}\) \d{3}-\d{4}$" />
<asp:Label id="Log" runat="server" EnableViewState="false" />
</form></body></html>
