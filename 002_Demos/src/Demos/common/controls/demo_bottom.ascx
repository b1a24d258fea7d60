<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_bottom.ascx.cs" Inherits="Demos.common.controls.demo_bottom" %>
<div class="demo-about"><%=AboutText%><%=DemoFolder%></div>
