<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysRolesSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>角色设置</title><link rel="stylesheet" href="../css/es.css" />
<script>
// sysRoleUser, opened in frmRoleUser, calls this after OK or Cancel.
function AfterRoleUser() { document.getElementById('frmRoleUser').src = 'about:blank'; }
</script></head>
<body><form id="Form1" runat="server">
  <div id="divRoles" runat="server"></div>
  <iframe id="frmRoleUser" name="frmRoleUser" src="about:blank" style="width:100%;height:420px;border:0"></iframe>
</form></body></html>
