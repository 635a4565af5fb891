<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.frmSchedule" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>执行时间</title><link rel="stylesheet" href="../css/es.css" />
<script>
// The schedule as setESAFPlan reads it: cycle|cycleNum|wks|monthDay|timesOneDay|HH:MM|interval|valUnit
// (cycle 0 day, 1 week, 2 month; wks "1,3" with 1 Monday; monthDay 32 the last day; valUnit 3 minutes, 4 hours).
var F = ['cycle', 'cycleNum', 'wks', 'monthDay', 'timesOneDay', 'startTime', 'interval', 'valUnit'];
function $(id) { return document.getElementById(id); }
function load() {
  var v = ($('hidV').value || '0|1||1|0|08:00|30|3').split('|');
  for (var i = 0; i < F.length; i++) if (F[i] != 'wks') $(F[i]).value = v[i];
  var wks = ',' + v[2] + ',';
  for (var d = 1; d <= 7; d++) $('wk' + d).checked = wks.indexOf(',' + d + ',') >= 0;
}
function ok() {
  var wks = [];
  for (var d = 1; d <= 7; d++) if ($('wk' + d).checked) wks.push(d);
  var v = [];
  for (var i = 0; i < F.length; i++) v.push(F[i] == 'wks' ? wks.join(',') : $(F[i]).value);
  var sch = v.join('|'), x = new XMLHttpRequest();
  x.open('POST', 'setESAFPlan.aspx?op=getDesc');
  x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
  x.setRequestHeader('xh-id', 'getDesc');
  x.onload = function () { var r = eval('(' + x.responseText + ')');
    if (!r.isOk) { alert(r.errMsg); return; } if (window.opener) window.opener.SetSchedule(sch, r.desc); window.close(); };
  x.send('sch=' + encodeURIComponent(sch));
}
</script></head>
<body onload="load()"><form id="form1" runat="server">
  每 <input type="text" id="cycleNum" size="2" />
  <select id="cycle"><option value="0">天</option><option value="1">周</option><option value="2">月</option></select><br />
  周：<label><input type="checkbox" id="wk1" />一</label><label><input type="checkbox" id="wk2" />二</label><label><input type="checkbox" id="wk3" />三</label><label><input type="checkbox" id="wk4" />四</label><label><input type="checkbox" id="wk5" />五</label><label><input type="checkbox" id="wk6" />六</label><label><input type="checkbox" id="wk7" />日</label><br />
  月的第 <input type="text" id="monthDay" size="2" /> 日（32：最后一天）<br />
  <select id="timesOneDay"><option value="0">一天一次</option><option value="1">一天多次</option></select>
  开始 <input type="text" id="startTime" size="5" /> 每 <input type="text" id="interval" size="3" />
  <select id="valUnit"><option value="3">分钟</option><option value="4">小时</option></select><br />
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
  <input type="hidden" id="hidV" runat="server" />
</form></body></html>
