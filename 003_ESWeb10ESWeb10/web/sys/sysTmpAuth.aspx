<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysTmpAuth" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>模板权限</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
function $(id) { return document.getElementById(id); }
var curRow = 1;
function setCurruntRow(n) {
  var t = $('tbAcl');
  for (var i = 1; i < t.rows.length; i++) t.rows[i].style.backgroundColor = (i == n ? '#fff5d7' : '');
  curRow = n;
}
function delItem() { var t = $('tbAcl'); if (t && curRow < t.rows.length) { t.deleteRow(curRow); setCurruntRow(Math.min(curRow, t.rows.length - 1)); } }
// A new row of the rights table (26 fields, as the server writes them): read right only, all departments.
function addRow(type, id, name) {
  var t = $('tbAcl'), n = t.rows.length;
  for (var i = 1; i < n; i++) { var c = t.rows[i].cells; if (c[25].innerText == type && c[20].innerText == id) return; }
  var r = t.insertRow(-1);
  var v = [type == '0' ? '角色' : '用户', name, '0', '', '全部部门', 'False', 'False', 'False', 'False', 'True', 'False', 'False', 'False',
           '0', 'False', 'False', 'False', '', '', '', id, 'False', '', '', '', type];
  for (var i = 0; i < v.length; i++) {
    var c = r.insertCell(-1);
    if (i >= 6 && i <= 12) c.innerHTML = "<input type='checkbox' id='chk'" + (v[i] == 'True' ? ' checked' : '') + '>';
    else { c.appendChild(document.createTextNode(v[i])); if (i == 4 && type == '0') c.innerHTML += "<input type='button' id='btn' style='width:30px' value='...' onclick='openDept(" + n + "," + $('hidIsOuter').value + ")'>"; }
    if ([2, 3, 5, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25].indexOf(i) >= 0) c.style.display = 'none';
  }
  r.onclick = function () { setCurruntRow(n); };
}
function ReturnSelectRoles(ids, names) { var a = ids.split(','), b = names.split(','); for (var i = 0; ids != '' && i < a.length; i++) addRow('0', a[i], b[i]); }
function ReturnSelectUsers(ids, names) { var a = ids.split(','), b = names.split(','); for (var i = 0; ids != '' && i < a.length; i++) addRow('1', a[i], b[i]); }
// The departments of a role's row, picked in sysSelectDepts.
var deptRow;
function openDept(n, isOuter) { deptRow = n; window.open('sysSelectDepts.aspx?dept=' + $('tbAcl').rows[n].cells[3].innerText + '&isAllowOuter=' + isOuter, 'depts', 'width=360,height=420'); }
function ReturnSelectDepts(ids, names) {
  var c = $('tbAcl').rows[deptRow].cells;
  c[2].innerText = ids == '' ? '0' : '1'; c[3].innerText = ids; c[4].firstChild.nodeValue = ids == '' ? '全部部门' : names;
}
// Puts the rights table into hidData, a line for each row of its 26 fields, and saves it through linkSave.
function saveAcl() {
  var t = document.getElementById('tbAcl'), rows = [];
  for (var i = 1; t && i < t.rows.length; i++) {
    var c = t.rows[i].cells, f = [];
    for (var j = 0; j < c.length; j++) {
      var k = c[j].getElementsByTagName('input')[0], n = c[j].firstChild;
      f.push(k && k.type == 'checkbox' ? (k.checked ? 'True' : 'False') : (n && n.nodeType == 3 ? n.nodeValue : ''));
    }
    rows.push(f.join('|'));
  }
  document.getElementById('hidData').value = rows.join('\n');
  __doPostBack('linkSave', '');
}
</script></head>
<body><form id="Form1" runat="server">
  <asp:CheckBox ID="chkAll" runat="server" />
  <select id="selFld" runat="server"></select>
  <div id="divAcl" runat="server"></div>
  <table><tr><td id="tdTab1" runat="server"></td></tr></table>
  <table><tr><td id="tdTab2" runat="server"></td></tr></table>
  <table><tr><td id="tdTab3" runat="server"></td></tr></table>
  <div id="tab1" runat="server"></div>
  <select id="selReadScope" runat="server"></select>
  <asp:CheckBox ID="chkSelf" runat="server" />
  <asp:CheckBox ID="chkBySub" runat="server" />
  <asp:CheckBox ID="chkFld1" runat="server" />
  <select id="selFld1" runat="server"></select>
  <asp:CheckBox ID="chkFld2" runat="server" />
  <select id="selFld2" runat="server"></select>
  <asp:CheckBox ID="chkFld3" runat="server" />
  <select id="selFld3" runat="server"></select>
  <asp:CheckBox ID="chkFld4" runat="server" />
  <select id="selFld4" runat="server"></select>
  <asp:CheckBox ID="chkFld5" runat="server" />
  <input type="text" id="txtDesc" runat="server" />
  <div id="tab2" runat="server"></div>
  <select id="selhideScope" runat="server"></select>
  <div id="divSelFld" runat="server"></div>
  <asp:TreeView ID="tvTreeView" runat="server" />
  <div id="tab3" runat="server"></div>
  <select id="selScope" runat="server"></select>
  <asp:CheckBox ID="chkOnlySelf" runat="server" />
  <div id="divFld" runat="server"></div>
  <asp:TreeView ID="tv2" runat="server" />
  <input type="button" id="btnAddRole" runat="server" value="加角色" onclick="window.open('ShowSelectRoles.aspx', 'roles', 'width=420,height=320')" />
  <input type="button" id="btnAddUser" runat="server" value="加用户" onclick="window.open('sysSelectUsers.aspx', 'users', 'width=640,height=480')" />
  <input type="button" id="btnDelItem" runat="server" value="删除" onclick="delItem()" />
  <input type="button" id="btnAcl" runat="server" value="字段权限" />
  <input type="button" id="btnSave" runat="server" value="保存" onclick="saveAcl()" />
  <input type="button" id="btnCancel" runat="server" value="取消" onclick="window.parent.closeAcl()" />
  <asp:LinkButton ID="linkSave" runat="server" Text="保存" OnClientClick="saveAcl(); return false;" />
  <input type="hidden" id="hidRoleIds" runat="server" />
  <input type="hidden" id="hidRoleNames" runat="server" />
  <input type="hidden" id="hidData" runat="server" />
  <input type="hidden" id="hidRtId" runat="server" />
  <input type="hidden" id="hidRtName" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
</form></body></html>
