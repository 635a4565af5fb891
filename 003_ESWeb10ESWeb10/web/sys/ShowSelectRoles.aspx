<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowSelectRoles" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择角色</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// Moves the selected (or all) roles from one list to the other.
function move(from, to, all) {
  var f = $(from), t = $(to);
  for (var i = 0; i < f.options.length; i++) if (all || f.options[i].selected) { t.appendChild(f.options[i]); i--; }
}
// Hands the chosen roles back to the page that opened the picker.
function ok() {
  var o = $('lstSelRoles').options, ids = [], nms = [];
  for (var i = 0; i < o.length; i++) { ids.push(o[i].value); nms.push(o[i].text); }
  window.opener.ReturnSelectRoles(ids.join(','), nms.join(',')); window.close();
}
</script></head>
<body><form id="Form1" runat="server">
  <asp:ListBox ID="lstRoles" runat="server" />
  <input type="button" id="btnRight" runat="server" value="&gt;" onclick="move('lstRoles', 'lstSelRoles')" />
  <input type="button" id="btnLeft" runat="server" value="&lt;" onclick="move('lstSelRoles', 'lstRoles')" />
  <input type="button" id="btnAllRight" runat="server" value="&gt;&gt;" onclick="move('lstRoles', 'lstSelRoles', true)" />
  <input type="button" id="btnAllLeft" runat="server" value="&lt;&lt;" onclick="move('lstSelRoles', 'lstRoles', true)" />
  <asp:ListBox ID="lstSelRoles" runat="server" /> <input type="button" value="确定" onclick="ok()" />
</form></body></html>
