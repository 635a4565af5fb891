<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.AgentSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>代理设置</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
function $(id) { return document.getElementById(id); }
// The date pickers (calendarInit): a click on the image picks a day into the box.
function calendarInit(txt, img) {
  $(img).onclick = function () {
    var d = document.createElement('input'); d.type = 'date'; d.style.position = 'absolute'; d.style.opacity = 0;
    this.parentNode.insertBefore(d, this); d.onchange = function () { $(txt).value = d.value; d.remove(); }; d.showPicker();
  };
}
// The agent, picked among the users (frmSelectUserS leaves the signed-in user out), and his department.
var userWin, tmpRow = 0;
function pickUser() { userWin = window.open('../sys/frmSelectUserS.aspx', 'users', 'width=640,height=480'); return false; }
function ReturnSelectUsers(ids, names) { $('tb_agentId').value = ids; $('tb_agentN').value = names; $('tb_deptN').value = userWin ? userWin.document.getElementById('hidDNames').value : ''; }
// Templates in frmSelectTmp: for the boxes above the list (row 0) or for row n of the list (OpenSeleteTmps, as the server writes it).
function pickTmps(n, ids, names) { tmpRow = n; window.open('../sys/frmSelectTmp.aspx?row=' + n + '&Ids=' + ids + '&Names=' + encodeURIComponent(names), 'tmps', 'width=640,height=480'); return false; }
function OpenSeleteTmps(n) {
  var c = $('tbAgent').rows[n].cells, sel = c[4].getElementsByTagName('select')[0];
  fill();
  if (window.event.target.tagName != 'SELECT' || sel.value == 'part') pickTmps(n, c[1].innerText, c[5].firstChild.nodeType == 3 ? c[5].firstChild.nodeValue : '');
}
function ReturnSelectTmps(ids, names) {
  if (tmpRow == 0) { $('tb_TmpsId').value = ids; $('tb_Tmps').value = names; return; }
  var c = $('tbAgent').rows[tmpRow].cells, b = c[5].getElementsByTagName('input')[0];
  c[1].innerText = ids; c[5].innerHTML = ''; c[5].appendChild(document.createTextNode(names)); c[5].appendChild(b);
  c[4].getElementsByTagName('select')[0].value = ids == '' ? 'all' : 'part'; fill();
}
// 添加: a row for each picked agent, as the server writes the list (id, template ids, department, name, scope, templates, delete).
function addAgent() {
  var ids = $('tb_agentId').value.split(','), names = $('tb_agentN').value.split(','), depts = $('tb_deptN').value.split(','), t = $('tbAgent');
  for (var i = 0; i < ids.length; i++) {
    if (ids[i] == '' || $('AG' + ids[i])) continue;
    var n = t.rows.length, r = t.insertRow(-1), part = $('tb_TmpsId').value != '';
    r.id = 'AG' + ids[i];
    for (var j = 0; j < 7; j++) r.insertCell(-1);
    r.cells[0].innerText = ids[i]; r.cells[0].style.display = 'none';
    r.cells[1].innerText = $('tb_TmpsId').value; r.cells[1].style.display = 'none';
    r.cells[2].innerText = depts[i] || ''; r.cells[3].innerText = names[i] || '';
    r.cells[4].innerHTML = "<select onchange='OpenSeleteTmps(" + n + ")'><option value='all'" + (part ? '' : ' selected') + ">全部</option><option value='part'" + (part ? ' selected' : '') + ">部分</option></select>";
    r.cells[5].appendChild(document.createTextNode($('tb_Tmps').value));
    r.cells[5].insertAdjacentHTML('beforeend', "<input type='button' value='...' onclick='OpenSeleteTmps(" + n + ")'>");
    r.cells[6].innerHTML = "<input type='button' value='删除' class='btn' onclick=\"DelAgent('" + r.id + "')\">";
  }
  $('tb_agentId').value = $('tb_agentN').value = $('tb_deptN').value = $('tb_TmpsId').value = $('tb_Tmps').value = '';
  fill();
}
// A deleted row is hidden, so that the rows keep the numbers that OpenSeleteTmps names.
function DelAgent(id) { $(id).style.display = 'none'; fill(); }
// The list into the fields that 保存 reads: agents (hidIds, hidNames, hidDepts), scope (hidSphere: 1 all, 0 part), templates (hidAllTmpIds, hidTmps: one | part per agent).
function fill() {
  var t = $('tbAgent'), v = { hidIds: [], hidNames: [], hidDepts: [], hidSphere: [], hidAllTmpIds: [], hidTmps: [] };
  for (var i = 1; t && i < t.rows.length; i++) {
    var c = t.rows[i].cells, f = c[5].firstChild;
    if (t.rows[i].style.display == 'none') continue;
    v.hidIds.push(c[0].innerText); v.hidDepts.push(c[2].innerText); v.hidNames.push(c[3].innerText);
    v.hidSphere.push(c[4].getElementsByTagName('select')[0].value == 'all' ? '1' : '0');
    v.hidAllTmpIds.push(c[1].innerText); v.hidTmps.push(f && f.nodeType == 3 ? f.nodeValue : '');
  }
  for (var k in v) $(k).value = v[k].join(k == 'hidAllTmpIds' || k == 'hidTmps' ? '|' : ',');
  $('hidTmpIds').value = $('hidAllTmpIds').value;
}
</script></head>
<body><form id="Form1" runat="server">
  <table id="tb_set" runat="server">
    <tr><td>部门</td><td><asp:TextBox ID="tb_deptN" runat="server" /><asp:TextBox ID="tb_deptId" runat="server" style="display:none" /></td></tr>
    <tr><td>代理人</td><td><asp:TextBox ID="tb_agentN" runat="server" /><asp:TextBox ID="tb_agentId" runat="server" style="display:none" /> <asp:LinkButton ID="btnAddUser" runat="server" OnClientClick="return pickUser()">选择</asp:LinkButton></td></tr>
    <tr><td>流程模板</td><td><asp:TextBox ID="tb_Tmps" runat="server" /><asp:TextBox ID="tb_TmpsId" runat="server" style="display:none" /> <asp:LinkButton ID="btnAddTmps" runat="server" OnClientClick="return pickTmps(0, $('tb_TmpsId').value, $('tb_Tmps').value)">选择</asp:LinkButton></td></tr>
    <tr><td></td><td><input type="button" id="btnAdd" runat="server" value="添加" onclick="addAgent()" /></td></tr>
  </table>
  <div id="divAgents" runat="server"></div>
  <div>开始 <asp:TextBox ID="txtBeginDate" runat="server" /><img id="CalendarBegin" runat="server" alt="" />
    <input type="radio" id="rdoNoDate" name="rdoDate" runat="server" onclick="$('CalendarEnd').style.display='none'" />不限期
    <input type="radio" id="rdoAuto" name="rdoDate" runat="server" onclick="$('CalendarEnd').style.display=''" />到 <asp:TextBox ID="txtEndDate" runat="server" /><img id="CalendarEnd" runat="server" alt="" /></div>
  <input type="hidden" id="hidIds" runat="server" /><input type="hidden" id="hidNames" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" /><input type="hidden" id="hidDeptNames" runat="server" />
  <input type="hidden" id="hidTmpIds" runat="server" /><input type="hidden" id="hidTmps" runat="server" />
  <input type="hidden" id="hidSphere" runat="server" /><input type="hidden" id="hidAllTmpIds" runat="server" />
  <asp:Button ID="btn_save" runat="server" Text="保存" /> <asp:Button ID="tbn_revoke" runat="server" Text="撤消代理" />
</form></body></html>
