<%@ Page Language="C#" %><rs:RapidSpellWInlineHelper ID="H" runat="server" />
