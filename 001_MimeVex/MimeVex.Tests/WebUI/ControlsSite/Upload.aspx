<%@ Page %>
<html><body><form id="form1" runat="server">
<asp:TextBox id="File1" runat="server" />
<mv:UploadDialogButton id="U1" runat="server" ControlToFill="File1" Value="Browse..." MaxBytes="1000" />
</form></body></html>
