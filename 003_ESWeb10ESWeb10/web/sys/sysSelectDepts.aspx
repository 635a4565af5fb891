<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysSelectDepts" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择部门</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// One department (noMulti=1): the clicked node; else the ticked nodes. Values are "T12": the id follows the kind letter.
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  if ($('hidnoMulti').value != '1') return;
  $('txtDept').value = a.innerText; $('hidDeptids').value = a.getAttribute('value').substring(1);
}
// Hands the departments to the page that opened the picker.
function ok() {
  var ids = $('hidDeptids').value, names = $('txtDept').value;
  if ($('hidnoMulti').value != '1') {
    var a = $('tvTreeView').getElementsByTagName('a'), i1 = [], n1 = [];
    for (var i = 0; i < a.length; i++) {
      var c = a[i].parentNode.getElementsByTagName('input')[0];
      if (a[i].getAttribute('value') && c && c.checked) { i1.push(a[i].getAttribute('value').substring(1)); n1.push(a[i].innerText); }
    }
    ids = i1.join(','); names = n1.join(',');
  }
  window.opener.ReturnSelectDepts(ids, names); window.close();
}
</script></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtDept" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidnoMulti" runat="server" />
  <input type="hidden" id="hidDeptids" runat="server" />
</form></body></html>
