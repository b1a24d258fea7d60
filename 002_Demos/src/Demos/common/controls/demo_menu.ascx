<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_menu.ascx.cs" Inherits="Demos.common.controls.demo_menu" %>
<mv:Menu ID="DemoMenu" runat="server" SiteMapXmlFile="~/common/xml/demos.xml" />
