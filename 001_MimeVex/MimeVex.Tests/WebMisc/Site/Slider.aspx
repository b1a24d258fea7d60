<%@ Page Language="C#" Inherits="MimeVex.Tests.WebMisc.SliderPage" %>
<html><body><form id="f" runat="server">
<mv:RichSlider ID="slider" runat="server" Orientation="Horizontal" StartValue="0" EndValue="10" SliderStepSmall="0.5" Value="2.5" AutoPostBack="true" Skin="~/skin.xml" StartLabel="low" EndLabel="high" />
</form></body></html>
