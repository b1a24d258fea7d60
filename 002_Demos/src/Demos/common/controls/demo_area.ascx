<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_area.ascx.cs" Inherits="Demos.common.controls.demo_area" %>
<div class="demo-area">
  <asp:Image ID="ProductImage" runat="server" AlternateText="Product logo" />
  <span class="demo-name"><%=Name%></span>
  <asp:HyperLink ID="LinkPrevious" runat="server" CssClass="demo-previous" Text="&laquo; Previous" />
  <asp:HyperLink ID="LinkNext" runat="server" CssClass="demo-next" Text="Next &raquo;" />
  <mv:NavBar ID="DemoNav" runat="server" />
</div>
