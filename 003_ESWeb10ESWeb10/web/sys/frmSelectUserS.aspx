<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.frmSelectUserS" %>
<!DOCTYPE html>
<html><head id="Head1" runat="server"><meta charset="utf-8" /><title>选择用户</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// The ticked rows of table t replace its rows in the lists (fields f, from cells cols; cell 1 is the id); others picked before stay.
function pick(t, f, cols) {
  var r = t ? t.rows : [], cur = {}, v = [], keep = [];
  for (var k = 0; k < f.length; k++) { v.push($(f[k]).value == '' ? [] : $(f[k]).value.split(',')); keep.push([]); }
  for (var i = 1; i < r.length; i++) cur[r[i].cells[1].innerText.trim()] = 1;
  for (var j = 0; j < v[0].length; j++) if (!cur[v[0][j]]) for (var k = 0; k < f.length; k++) keep[k].push(v[k][j] || '');
  for (var i = 1; i < r.length; i++) {
    var c = r[i].cells, chk = c[0].getElementsByTagName('input')[0];
    if (chk && chk.checked) for (var k = 0; k < f.length; k++) keep[k].push(c[cols[k]].innerText.trim());
  }
  for (var k = 0; k < f.length; k++) $(f[k]).value = keep[k].join(',');
}
// A department of the tree (value "T12") shows its users; the users picked so far go along.
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  location.href = 'frmSelectUserS.aspx?rootDeptId=' + a.getAttribute('value').substring(1) + '&Ids=' + $('hidIds').value +
    '&Names=' + encodeURIComponent($('txtNames').value) + '&Logins=' + encodeURIComponent($('hidLogin').value) + '&DNames=' + encodeURIComponent($('hidDNames').value);
}
// Rows of the users' table: tick, id, department, name, login.
function SetUsers() {
  $('hidNames').value = $('txtNames').value;
  pick($('TbUsers'), ['hidIds', 'hidNames', 'hidLogin', 'hidDNames'], [1, 3, 4, 2]);
  $('txtNames').value = $('hidNames').value;
}
function ok() { window.opener.ReturnSelectUsers($('hidIds').value, $('txtNames').value); window.close(); }
</script></head>
<body><form id="Form1" runat="server">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <table><tr><td id="td_selUser" runat="server"></td></tr></table>
  <asp:TextBox ID="txtNames" runat="server" />
  <div id="divUsers" runat="server"></div>
  <input type="hidden" id="hidNames" />
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" />
  <input type="hidden" id="hidDNames" runat="server" />
  <input type="hidden" id="hidrootDeptId" runat="server" />
  <input type="hidden" id="hidLogin" runat="server" />
  <input type="hidden" id="hidisShowChecked" runat="server" />
</form></body></html>
