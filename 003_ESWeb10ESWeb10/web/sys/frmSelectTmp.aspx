<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.frmSelectTmp" %>
<!DOCTYPE html>
<html><head id="Head1" runat="server"><meta charset="utf-8" /><title>选择模板</title><link rel="stylesheet" href="../css/es.css" />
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
// Rows of TbTmps: tick, template id, class name (hidden), template name.
function SetTmps() { pick($('TbTmps'), ['hidIds', 'hidNames'], [1, 3]); $('txtNames').value = $('hidNames').value; }
function ok() { window.opener.ReturnSelectTmps($('hidIds').value, $('hidNames').value); window.close(); }
</script></head>
<body><form id="Form1" runat="server">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <table><tr><td id="td_selUser" runat="server"></td></tr></table>
  <asp:TextBox ID="txtNames" runat="server" />
  <div id="divTmps" runat="server"></div>
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidRow" runat="server" />
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidNames" runat="server" />
  <input type="hidden" id="hidTmpName" runat="server" />
</form></body></html>
