<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.frmAutoFill" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>自动填报计划</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// Sends a form to setESAFPlan.aspx (op checkUnique, getDesc or save); done gets its JSON answer.
function post(op, fields, done) {
  var x = new XMLHttpRequest(), body = [];
  for (var k in fields) body.push(k + '=' + encodeURIComponent(fields[k]));
  x.open('POST', 'setESAFPlan.aspx?op=' + op);
  x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
  x.setRequestHeader('xh-id', op);
  x.onload = function () { var r = eval('(' + x.responseText + ')'); if (r.isOk) done(r); else alert(r.errMsg); };
  x.send(body.join('&'));
}
function load() { $('txtName').value = $('hidName').value; $('txtTmpIds').value = $('hidTmpIds').value;
  $('spTmpNames').innerText = $('hidTmpNames').value; $('spSchedule').innerText = $('hidScheduleDesc').value; }
// frmSchedule hands back the schedule and its description.
function SetSchedule(v, desc) { $('hidSchedule').value = v; $('hidScheduleDesc').value = desc; $('spSchedule').innerText = desc; }
function editSchedule() { window.open('frmSchedule.aspx?v=' + encodeURIComponent($('hidSchedule').value), 'schedule', 'width=480,height=320'); }
function save() {
  post('save', { id: $('hidId').value, name: $('txtName').value, rtIds: $('txtTmpIds').value, sch: $('hidSchedule').value }, function () {
    if (window.opener) window.opener.location.reload(); window.close(); });
}
</script></head>
<body onload="load()"><form id="form1" runat="server">
  <table>
    <tr><td>计划名称</td><td><input type="text" id="txtName" /></td></tr>
    <tr><td>模板</td><td><input type="text" id="txtTmpIds" /> <span id="spTmpNames"></span></td></tr>
    <tr><td>执行时间</td><td><span id="spSchedule"></span> <input type="button" value="设置" onclick="editSchedule()" /></td></tr>
  </table>
  <input type="button" value="保存" onclick="save()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidId" runat="server" /><input type="hidden" id="hidName" runat="server" />
  <input type="hidden" id="hidTmpIds" runat="server" /><input type="hidden" id="hidTmpNames" runat="server" />
  <input type="hidden" id="hidSchedule" runat="server" value="0|1||1|0|08:00|30|3|" /><input type="hidden" id="hidScheduleDesc" runat="server" />
</form></body></html>
