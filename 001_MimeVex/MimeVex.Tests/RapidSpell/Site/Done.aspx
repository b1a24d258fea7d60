<%@ Page Language="C#" %>
<html><body><pre id="corrected"><%= Server.HtmlEncode(Request.Form["CorrectedText"] ?? "") %></pre></body></html>
