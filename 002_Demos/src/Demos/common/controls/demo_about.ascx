<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="demo_about.ascx.cs" Inherits="Demos.common.controls.demo_about" %>
<div class="demo-about"><%=AboutText%><%=DemoFolder%></div>
