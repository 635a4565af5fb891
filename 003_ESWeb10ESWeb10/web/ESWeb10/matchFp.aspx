<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.matchFp" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>指纹比对</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// Opened by index.aspx (OpenFpWindow), or by a form's fingerprint field (links.js, esFp), with the templates that the
// server handed out: sFpTemplates (Base64) and sFpUserIds (the user of each), both comma lists. The reader is bound by the driver's progId (002's
// fpInterfaces.xml); its browser control, a device that is not here, matches a press against the templates and calls
// fpMatched with the index of the template it matched (-1: none). The user of that template is put into the sign-in
// form (txtUidMatchedByFp), which is sent again; a form takes it in its esFpMatched.
function say(s) { document.getElementById('msg').innerHTML = s; }
function fpMatched(k) {
  var o = window.opener, ids = o.sFpUserIds.split(',');
  if (k < 0 || k >= ids.length) { say('比对失败'); return; }
  if (o.esFpMatched) o.esFpMatched(ids[k]);
  else { o.document.getElementById('txtUidMatchedByFp').value = ids[k]; o.document.getElementById('btnSubmit').click(); }
  window.close();
}
function bindReader() {
  var drv = null;
  try { drv = new ActiveXObject('CoESFpDriverLib.ESFpDriver'); } catch (e) { }
  if (drv == null || drv.BindDevice() == 0) say('连接指纹仪设备失败');
}
</script>
</head>
<body onload="bindReader()">
<form id="form1" runat="server">
<div class="box"><p id="msg">请按手指...</p><input type="button" value="关闭" onclick="window.close()" /></div>
</form>
</body>
</html>
