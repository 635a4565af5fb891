<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowRt" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择模板</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  function doCancel() { window.close(); }
  // A click on a node (TreeNodeEx: its value is a template's id, or a folder's name). A folder only opens; a template is
  // the choice: it goes into the boxes, and its workbook (RequestUrl/getDloadRtUrl.aspx) is downloaded.
  function nodeClicked(a) {
    if (a.href.indexOf('TreeView_ToggleExpand') >= 0) return;
    if (window.event) window.event.preventDefault();
    document.getElementById('txtTid').value = a.getAttribute('value');
    document.getElementById('txtTname').value = a.textContent;
    var x = new XMLHttpRequest();
    x.open('POST', '../RequestUrl/getDloadRtUrl.aspx');
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.setRequestHeader('xh-id', '1');
    x.onload = function () {
      var r;
      try { r = JSON.parse(x.responseText); } catch (e) { r = { errMsg: '模板不能下载。' }; }
      if (r.isOk) location.href = new URL(r.sRturl, x.responseURL).href; else alert(r.errMsg);
    };
    x.send('sTid=' + encodeURIComponent(a.getAttribute('value')));
  }
</script></head>
<body><form id="Form1" runat="server">
  模板 <asp:TextBox ID="txtTname" runat="server" /><input type="hidden" id="txtTid" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
</form></body></html>
