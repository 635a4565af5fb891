<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysSelectUsers" %>
<%@ Register TagPrefix="et" Namespace="ESWeb10" Assembly="ESWeb10" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择用户</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// A department of the tree (value "T12") lists its users (and those of its sub-departments).
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  $('hidrootDeptId').value = a.getAttribute('value').substring(1);
  __doPostBack('refreshSelf', '');
}
function rows() { var g = $('grd'); return g ? g.rows : []; }
// The ticked users of the grid replace its users in hidIds/hidNames/hidLogin/hidDNames; others picked before stay.
function GetSelectUsers() {
  var f = ['hidIds', 'hidNames', 'hidLogin', 'hidDNames'], cols = [1, 2, 3, 4], cur = {}, r = rows(), v = [];
  for (var k = 0; k < f.length; k++) v.push($(f[k]).value == '' ? [] : $(f[k]).value.split(','));
  for (var i = 1; i < r.length; i++) cur[r[i].cells[1].innerText.trim()] = r[i];
  var keep = [[], [], [], []];
  for (var j = 0; j < v[0].length; j++) if (!cur[v[0][j]]) for (var k = 0; k < f.length; k++) keep[k].push(v[k][j] || '');
  for (var i = 1; i < r.length; i++) {
    var c = r[i].cells, chk = c[0].getElementsByTagName('input')[0];
    if (chk && chk.checked) for (var k = 0; k < f.length; k++) keep[k].push(c[cols[k]].innerText.trim());
  }
  for (var k = 0; k < f.length; k++) $(f[k]).value = keep[k].join(',');
  $('txtNames').value = $('hidNames').value;
}
// Ticks the users picked before when the grid is shown.
window.addEventListener('load', function () {
  var ids = ',' + $('hidIds').value + ',', r = rows();
  for (var i = 1; i < r.length; i++) { var chk = r[i].cells[0].getElementsByTagName('input')[0]; if (chk) chk.checked = ids.indexOf(',' + r[i].cells[1].innerText.trim() + ',') >= 0; }
});
function ok() { window.opener.ReturnSelectUsers($('hidIds').value, $('hidNames').value); window.close(); }
</script></head>
<body><form id="Form1" runat="server">
  <et:TreeViewEx ID="tvTreeView" runat="server" />
  <div id="divUsers" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" ><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:TextBox ID="txtNames" runat="server" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidNames" runat="server" />
  <input type="hidden" id="hidDNames" runat="server" />
  <input type="hidden" id="hidLogin" runat="server" />
  <input type="hidden" id="hidrootDeptId" runat="server" />
  <input type="hidden" id="hidbuiltInIds" runat="server" />
  <input type="hidden" id="hidInfo" runat="server" />
  <input type="hidden" id="hidDeptIds" runat="server" />
</form></body></html>
