<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_footer.ascx.cs" Inherits="Demos.common.controls.demo_footer" %>
<div class="demo-footer">MimeVex web controls</div>
