<%@ Page Inherits="MimeVex.Tests.AlbumPage" %>
<html><body><form id="form1" runat="server">
<mv:SmartPhotoAlbum id="A1" runat="server" />
</form></body></html>
