<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysUsersSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>用户设置</title><link rel="stylesheet" href="../css/es.css" />
<script>
// A node of the tree (value "T12", an outer one "O12") shows its departments or users in frmGrd.
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  var v = a.getAttribute('value') || '';
  document.getElementById('frmGrd').src = 'sysShowGrd.aspx?t=user&rootDeptId=' + v.substring(1) + '&rootDeptName=' + encodeURIComponent(a.innerText) + (v.charAt(0) == 'O' ? '&isOuter=1' : '');
}
</script></head>
<body><form id="Form1" runat="server">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <iframe id="frmGrd" runat="server"></iframe>
</form></body></html>
