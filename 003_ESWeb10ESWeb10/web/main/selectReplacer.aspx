<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.selectReplacer" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>代理</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  代理谁工作：<asp:DropDownList ID="cboReplacer" runat="server" />
  <input type="button" value="确定" onclick="location.href='frameset.aspx?conid=' + document.getElementById('cboReplacer').value" />
  <input type="button" value="自己工作" onclick="location.href='frameset.aspx'" />
</form></body></html>
