<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_header.ascx.cs" Inherits="Demos.common.controls.demo_header" %>
<link rel="stylesheet" type="text/css" href="<%= ResolveUrl("~/common/css/demos.css") %>" />
<div class="demo-header">MimeVex Live Demos</div>
