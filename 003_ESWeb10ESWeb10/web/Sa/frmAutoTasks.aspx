<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.frmAutoTasks" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>自动任务</title><link rel="stylesheet" href="../css/es.css" />
<script>
// Selects row n of the grid: its plan id (hidden last cell) and name go to hidSelIds/hidSelNames.
function setRow(n, sel, out) {
  var rows = document.getElementById('grd').rows;
  for (var i = 1; i < rows.length; i++) rows[i].style.backgroundColor = (i == n ? sel : out);
  var cells = rows[n].cells;
  document.getElementById('hidCurruntRow').value = n;
  document.getElementById('hidSelIds').value = cells[cells.length - 1].innerText;
  document.getElementById('hidSelNames').value = cells[0].innerText;
}
function editPlan(isNew) {
  var id = isNew ? '' : document.getElementById('hidSelIds').value;
  window.open('frmAutoFill.aspx?id=' + id, 'autoFill', 'width=520,height=360');
}
</script></head>
<body><form id="Form1" runat="server">
  <input type="button" id="btnNew" runat="server" value="新建" onclick="editPlan(true)" />
  <input type="button" id="btnProp" runat="server" value="属性" onclick="editPlan(false)" />
  <asp:Button ID="btnDelete" runat="server" Text="删除" OnClientClick="return confirm('删除所选计划？')" />
  <asp:LinkButton ID="refreshSelf" runat="server" style="display:none" />
  <asp:DataGrid ID="grd" runat="server" EnableViewState="false" AutoGenerateColumns="true" AllowSorting="true" OnSortCommand="dataGridSort" />
  <div>共 <asp:Label ID="lblRecordNum" runat="server" /> 条
    <asp:LinkButton ID="btnFirst" runat="server" OnCommand="PageChange" CommandArgument="first">首页</asp:LinkButton><asp:Label ID="lblFirst" runat="server">首页</asp:Label>
    <asp:LinkButton ID="btnPre" runat="server" OnCommand="PageChange" CommandArgument="pre">上页</asp:LinkButton><asp:Label ID="lblPre" runat="server">上页</asp:Label>
    <asp:LinkButton ID="btnNext" runat="server" OnCommand="PageChange" CommandArgument="next">下页</asp:LinkButton><asp:Label ID="lblNext" runat="server">下页</asp:Label>
    <asp:LinkButton ID="btnLast" runat="server" OnCommand="PageChange" CommandArgument="last">末页</asp:LinkButton><asp:Label ID="lblLast" runat="server">末页</asp:Label>
    <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" />
    <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" /></div>
  <input type="hidden" id="hidCurruntRow" runat="server" /><input type="hidden" id="hidSelIds" runat="server" /><input type="hidden" id="hidSelNames" runat="server" />
</form></body></html>
