<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysSelectDepts" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择部门</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtDept" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
  <input type="hidden" id="hidnoMulti" runat="server" />
  <input type="hidden" id="hidDeptids" runat="server" />
</form></body></html>
