<%@ Page %>
<html><body><form id="form1" runat="server">
<mv:SmartPhotoAlbum id="A2" runat="server" XmlPath="album.xml" />
</form></body></html>
