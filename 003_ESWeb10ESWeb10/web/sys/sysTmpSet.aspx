<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysTmpSet" %>
<!DOCTYPE html>
<html><head id="Head1" runat="server"><meta charset="utf-8" /><title>模板设置</title><link rel="stylesheet" href="../css/es.css" />
<script>
// A folder of the tree (value "T12", the root "T-1") shows its templates in frmGrd.
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  document.getElementById('frmGrd').src = 'sysShowTmpList.aspx?n=' + encodeURIComponent(a.getAttribute('value') || '');
}
</script></head>
<body><form id="Form1" runat="server" style="display:flex;flex-direction:column;align-items:flex-start;height:calc(100vh - 16px)">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <iframe id="frmGrd" runat="server" style="flex:1;width:100%;border:0"></iframe>
</form></body></html>
