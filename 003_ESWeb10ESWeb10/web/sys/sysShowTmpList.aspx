<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysShowTmpList" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>模板</title><link rel="stylesheet" href="../css/es.css" />
<script>
var curRow = -1;
// Row n of the templates (0 = first) becomes the current one.
function setRow(n) {
  var r = document.getElementById('tbTmps').rows;
  for (var i = 0; i < r.length; i++) r[i].style.backgroundColor = (i == n ? '#fff5d7' : '');
  curRow = n;
}
// Opens page (sysTmpAuth.aspx or sysTmpDesigner.aspx) for the current template in frmAcl.
function openAcl(page) {
  if (curRow < 0) return;
  var c = document.getElementById('tbTmps').rows[curRow].cells;
  document.getElementById('frmAcl').src = page + '?rtId=' + encodeURIComponent(c[0].innerText) + '&rtName=' + encodeURIComponent(c[1].innerText);
}
// sysTmpAuth and sysTmpDesigner, opened in frmAcl, call this when they are done.
function closeAcl() { document.getElementById('frmAcl').src = 'about:blank'; }
</script></head>
<body><form id="Form1" runat="server" style="display:flex;flex-direction:column;align-items:flex-start;height:calc(100vh - 16px)">
  <div id="divTmps" runat="server"></div>
  <div><input type="button" id="btnAuth" value="权限" onclick="openAcl('sysTmpAuth.aspx')" />
  <input type="button" id="btnDesigner" value="设计者" onclick="openAcl('sysTmpDesigner.aspx')" /></div>
  <iframe id="frmAcl" name="frmAcl" src="about:blank" style="flex:1;width:100%;border:0"></iframe>
</form></body></html>
