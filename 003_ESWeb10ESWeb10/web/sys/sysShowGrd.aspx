<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysShowGrd" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>部门和用户</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
var isDept = function () { return $('hidType').value == 'dept'; };
// The server writes some calls at the top of the form: they run once the page is there.
function later(f) { if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', f); else f(); }
// Row n (1 = first data row) becomes the current one.
function setRow(n, sel, out) { later(function () {
  var rows = $('grd').rows;
  for (var i = 1; i < rows.length; i++) rows[i].style.backgroundColor = (i == n ? sel : out);
  $('hidCurruntRow').value = n - 1;
  if (isDept()) return;
  // Users: unlock only a locked one (cell 6), delete no built-in one (cell 5).
  var c = rows[n].cells;
  $('btnUnLock').style.display = c[6].innerText.trim() == '' ? 'none' : '';
  $('btnDelete').style.display = c[5].innerText.trim() == '' || c[5].innerText.trim() == '否' ? '' : 'none';
}); }
function cur() { return $('grd').rows[(+$('hidCurruntRow').value || 0) + 1].cells; }
// "id|no" of the ticked rows (departments: id in cell 5, number in 1; users: id in 1, login in 2), else of the current row.
function selIds() {
  var rows = $('grd').rows, a = [];
  for (var i = 1; i < rows.length; i++) {
    var c = rows[i].cells, chk = c[0].getElementsByTagName('input')[0];
    if (chk && chk.checked) a.push(isDept() ? c[5].innerText + '|' + c[1].innerText : c[1].innerText + '|' + c[2].innerText);
  }
  if (a.length == 0 && rows.length > 1) { var c = cur(); a.push(isDept() ? c[5].innerText + '|' + c[1].innerText : c[1].innerText + '|' + c[2].innerText); }
  return a.join(',');
}
// The server's answer to a delete: builtIns cannot go; ids are deleted once confirmed.
function setDel(ids, nos, builtIns) { later(function () {
  if (builtIns != '') alert(builtIns);
  if (ids == '' || !confirm(nos)) { $('hidSelIds').value = ''; return; }
  $('hidSelIds').value = ids; $('hidIsDel').value = '1'; $('btnDelete').click();
}); }
function showProp() {
  if (!isDept()) return;
  var c = cur();
  location.href = 'sysDept.aspx?dept=' + encodeURIComponent(c[2].innerText) + '&isOuter=' + c[4].innerText;
}
// A new department under the one shown (none shown: a top one).
function addDept() {
  location.href = 'sysDept.aspx?superDeptId=' + $('hidDeptId').value + '&superDeptName=' + encodeURIComponent($('hidDeptName').value) + ($('hidIsOuter').value == '1' ? '&isOuter=1' : '');
}
later(function () { if (!isDept()) $('btnAddDept').style.display = 'none'; });
function showAdmin() {
  var c = cur();
  location.href = 'sysDeptAdmin.aspx?deptId=' + c[5].innerText + '&deptName=' + encodeURIComponent(c[2].innerText);
}
</script></head>
<body><form id="Form1" runat="server">
  <input type="button" id="btnAddDept" value="新增" onclick="addDept()" />
  <input type="button" id="btnProp" runat="server" value="属性" onclick="showProp()" />
  <asp:Button ID="btnDelete" runat="server" Text="删除" OnClientClick="if ($('hidIsDel').value == '') $('hidSelIds').value = selIds();" />
  <input type="button" id="btnDeptAdmin" runat="server" value="管理员" onclick="showAdmin()" />
  <asp:Button ID="btnUnLock" runat="server" Text="解锁" />
  <asp:Button ID="btnClearPwd" runat="server" Text="清空密码" />
  <input type="button" id="btnHandOverJob" runat="server" value="交接工作" />
  <input type="button" id="btnHandOverDesign" runat="server" value="交接设计" />
  <es:DataGridEx ID="grd" runat="server" AllowSorting="true" AllowPaging="true" OnSortCommand="dataGridSort"><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Label ID="lblRecordNum" runat="server" />
  <asp:LinkButton ID="btnFirst" runat="server" Text="首页" CommandArgument="first" OnCommand="PageChange" />
  <asp:Label ID="lblFirst" runat="server" />
  <asp:LinkButton ID="btnPre" runat="server" Text="上一页" CommandArgument="pre" OnCommand="PageChange" />
  <asp:Label ID="lblPre" runat="server" />
  <asp:LinkButton ID="btnNext" runat="server" Text="下一页" CommandArgument="next" OnCommand="PageChange" />
  <asp:Label ID="lblNext" runat="server" />
  <asp:LinkButton ID="btnLast" runat="server" Text="末页" CommandArgument="last" OnCommand="PageChange" />
  <asp:Label ID="lblLast" runat="server" />
  <asp:Label ID="lblCurPage" runat="server" />
  <asp:Label ID="lblPageNum" runat="server" />
  <asp:TextBox ID="txtCurPage" runat="server" />
  <asp:Button ID="btnGo" runat="server" Text="转到" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="hidden" id="hidType" runat="server" />
  <input type="hidden" id="hidDeptName" runat="server" />
  <input type="hidden" id="hidDeptId" runat="server" />
  <input type="hidden" id="hidCurruntRow" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
  <input type="hidden" id="hidSelIds" runat="server" />
  <input type="hidden" id="hidIsDel" runat="server" />
</form></body></html>
