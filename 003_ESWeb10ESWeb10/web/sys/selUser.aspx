<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.selUser1" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择用户</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// The users given to the page (names and ids, ",") fill the list of picked users.
function showUsersToList(names, ids) {
  var go = function () {
    var l = $('lstSelUsers'), n = names == '' ? [] : names.split(','), d = ids.split(',');
    l.options.length = 0;
    for (var i = 0; i < n.length; i++) l.options.add(new Option(n[i], d[i]));
    $('hidUsers').value = names; $('hidIds').value = ids;
  };
  if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', go); else go();
}
// A node ticks its box (values "T_12" for departments); the tree does not post back.
function nodeClicked(a) {
  if (window.event) window.event.preventDefault();
  var c = a.parentNode.getElementsByTagName('input')[0]; if (c) c.checked = !c.checked;
}
</script></head>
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
