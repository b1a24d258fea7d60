<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_container.ascx.cs" Inherits="Demos.common.controls.demo_container" %>
<%@ Register TagPrefix="demo" TagName="area" Src="demo_area.ascx" %>
<h1 class="demo-title"><%=Title%></h1>
<demo:area runat="server" />
