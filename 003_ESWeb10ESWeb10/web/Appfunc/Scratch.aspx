<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Scratch" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>Scratch</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // The older picker of a tree field (as popupTree.aspx): a click takes a node's text (a leaf's only, when leafOnly;
  // the checked nodes' texts, comma-separated, when multi), OK fills the form's field named by the query's f.
  var tree = { leafOnly: true, multi: false };
  function initTree(leafOnly, multi, fillStyle, separateFill, maxSel, id) { tree.leafOnly = leafOnly; tree.multi = multi; }
  function doCancel() { window.close(); }
  function nodeClicked(e) {
    var li = e.target.closest('li'), box = document.getElementById('TextBox1');
    if (!li) return;
    if (tree.multi) {
      box.value = Array.prototype.map.call(document.querySelectorAll('#tvTreeView input:checked'),
        function (c) { return c.nextSibling.textContent; }).join(',');
    } else if (!(tree.leafOnly && li.className == 'nonleaf')) box.value = li.querySelector('span').textContent;
  }
  function nodeDblClicked(e) { nodeClicked(e); if (!tree.multi) pick(); }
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
  <asp:Button ID="btnOK" runat="server" OnClientClick="pick(); return false;" />
  <input type="hidden" id="txtOldValue" runat="server" />
  <div onclick="nodeClicked(event)" ondblclick="nodeDblClicked(event)"><ie:TreeView ID="tvTreeView" runat="server" /></div>
</form>
</body></html>
