<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowRtClass" %>
<!DOCTYPE html>
<html><head id="Head1" runat="server"><meta charset="utf-8" /><title>模板分类</title>
<script type="text/javascript">
function nodeClicked(n) { document.getElementById('hidRtCls').value = n.innerText || n.textContent; }
function doCancel() { window.close(); }
</script></head>
<body><form id="Form1" runat="server">
  <asp:TreeView ID="tvTreeView" runat="server" />
  <asp:TextBox ID="hidRtCls" runat="server" /><input type="hidden" id="hidTmpclassId" runat="server" />
  <input type="button" value="确定" onclick="window.returnValue = document.getElementById('hidRtCls').value; window.close();" />
  <input type="button" value="取消" onclick="doCancel()" />
</form></body></html>
