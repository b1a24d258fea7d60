<%@ Page Language="C#" Inherits="MimeVex.Tests.WebMisc.SliderPage" %>
<html><body><form id="f" runat="server">
<mv:RichSlider ID="slider" runat="server" Orientation="Vertical" StartValue="100" EndValue="200" Value="125" AutoPostBack="true" Skin="~/skin.xml" StartLabel="100" EndLabel="200" />
</form></body></html>
