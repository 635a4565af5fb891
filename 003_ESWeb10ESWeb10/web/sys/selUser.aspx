<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.selUser1" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择用户</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:DropDownList ID="cboDR" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
  <asp:DropDownList ID="cboDept" runat="server" />
  <iframe id="igrid" runat="server"></iframe>
  <asp:ListBox ID="lstSelUsers" runat="server" />
  <input type="hidden" id="hidselUser" runat="server" />
  <input type="hidden" id="hidselIds" runat="server" />
  <input type="hidden" id="hidUsers" runat="server" />
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" />
  <input type="hidden" id="hidRoles" runat="server" />
  <input type="hidden" id="hidExceptCom" runat="server" />
  <input type="hidden" id="hidrtId" runat="server" />
  <input type="hidden" id="hidAssignedUsers" runat="server" />
</form></body></html>
