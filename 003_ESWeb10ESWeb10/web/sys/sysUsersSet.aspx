<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysUsersSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>用户设置</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <iframe id="frmGrd" runat="server"></iframe>
</form></body></html>
