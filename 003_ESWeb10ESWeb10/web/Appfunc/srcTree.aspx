<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ProcStateTree_" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>流程</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// Asks procStateTree1.aspx for the schedule of the work item in the query string and lists its steps.
function loadProc() {
  var m = /[?&]wiId=([^&]*)/.exec(location.search), x = new XMLHttpRequest();
  if (!m) return;
  x.open('GET', 'procStateTree1.aspx?wiId=' + m[1]);
  x.onload = function () {
    var out = document.getElementById('proc');
    if (!x.responseText) { out.textContent = '没有这个工作项目的流程。'; return; }
    var p = JSON.parse(x.responseText), ul = document.createElement('ul');
    out.textContent = p.name;
    (p.children || []).forEach(function (w) {
      var li = document.createElement('li');
      li.textContent = w.wftName + ' - ' + w.userName + ' - ' + (w.state == '2' ? '已办 ' + w.comDate : '待办');
      ul.appendChild(li);
    });
    out.appendChild(ul);
  };
  x.send();
}
</script></head>
<body onload="loadProc()"><form id="Form1" runat="server"><div id="proc"></div></form></body></html>
