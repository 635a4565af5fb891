<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.popupTree" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>popupTree</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // The picker of a tree field: a click takes a node's text (several, comma-separated, when multi), OK fills the
  // form's field named by the query's f.
  var tree = { leafOnly: true, multi: false };
  function initTree(leafOnly, multi, fillStyle, separateFill, maxSel, id) { tree.leafOnly = leafOnly; tree.multi = multi; }
  function doCancel() { window.close(); }
  function nodeClicked(e) {
    var a = e.target.closest('a'); if (!a || a.href.indexOf('__doPostBack') < 0) return;
    e.preventDefault();
    var box = document.getElementById('TextBox1'), t = a.textContent;
    box.value = tree.multi && box.value ? box.value + ',' + t : t;
  }
  function nodeDblClicked(e) { nodeClicked(e); pick(); }
  function pick() {
    var f = new URLSearchParams(location.search).get('f');
    // The picked value goes into the form's box, which then changes as a typed one does (the form's requestCal).
    var b = opener && f && opener.document.getElementsByName(f)[0];
    if (b) { b.value = document.getElementById('TextBox1').value; b.dispatchEvent(new opener.Event('change', { bubbles: true })); }
    window.close();
  }
</script></head>
<body>
<form id="Form1" runat="server">
  <asp:TextBox ID="TextBox1" runat="server" />
  <input type="button" id="btnOK" runat="server" onclick="pick()" />
  <input type="hidden" id="txtOldValue" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
</form>
</body></html>
