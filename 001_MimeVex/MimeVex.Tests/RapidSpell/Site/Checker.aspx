<%@ Page Language="C#" %>
<html><body>
<rs:RapidSpellWeb ID="RSW" runat="server" />
</body></html>
