<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_top.ascx.cs" Inherits="Demos.common.controls.demo_top" %>
<asp:Literal ID="Css" runat="server" />
<div class="demo-top">
  <asp:Image ID="home" runat="server" ImageUrl="~/common/images/demos/header-home.png" AlternateText="Home" />
  <asp:Image ID="website" runat="server" ImageUrl="~/common/images/demos/header-website.png" AlternateText="Website" />
  <asp:Image ID="ca_logo" runat="server" ImageUrl="~/common/images/demos/header-logo.png" AlternateText="Logo" />
</div>
<div class="breadcrumbs">
  <mv:SiteMap ID="Breadcrumbs" runat="server" SiteMapLayout="Breadcrumbs" SiteMapXmlFile="~/common/xml/demos.xml" />
</div>
