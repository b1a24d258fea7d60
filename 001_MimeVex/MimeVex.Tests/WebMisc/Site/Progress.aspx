<%@ Page Language="C#" Inherits="MimeVex.Tests.WebMisc.ProgressPage" %>
<html><body>
<mvp:TextProgressor ID="bar" runat="server" Text="#wp_progress# of 100 (#wp_percent#%)" AltImageUrl="old.gif" />
<mvp:ImageBlockProgressor ID="blocks" runat="server" ImageUrl="block.gif" ImageWidth="10" ImageHeight="10" Width="60" Height="14" BorderWidth="2" AltImageUrl="old.gif" />
<mvp:Label ID="lbl" runat="server" />
</body></html>
