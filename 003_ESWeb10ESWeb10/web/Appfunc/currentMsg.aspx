<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_currentMsg" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>消息</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
function popmsg(title, text) {
  var d = document.getElementById('msg');
  d.innerHTML = '<b>' + title + '</b><br>' + text;
  d.style.display = '';
}
</script></head>
<body><form id="form1" runat="server"><div id="msg" style="display:none"></div></form></body></html>
