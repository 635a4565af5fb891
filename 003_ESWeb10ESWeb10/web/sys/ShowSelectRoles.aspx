<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowSelectRoles" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择角色</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:ListBox ID="lstRoles" runat="server" />
  <input type="button" id="btnRight" runat="server" value="&gt;" />
  <input type="button" id="btnLeft" runat="server" value="&lt;" />
  <input type="button" id="btnAllRight" runat="server" value="&gt;&gt;" />
  <input type="button" id="btnAllLeft" runat="server" value="&lt;&lt;" />
  <asp:ListBox ID="lstSelRoles" runat="server" />
</form></body></html>
