<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_main" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title><%= HttpUtility.HtmlEncode(a_sRptName) %></title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // What the save dialog (preSave.aspx, in the frame below the form) calls back.
  var ES = { hidWaiting: function () {} };
  function getNotifier() { return { hide: function () {} }; }
  function preSaveDialogIsShow() { document.getElementById('preSave').style.display = 'block'; }
  function handleSaveResponse(aepUrl, msg, updId, nextUrl) {
    if (msg) alert(msg.replace(/<br>/g, '\n').replace(/&nbsp;/g, ' '));
    if (nextUrl && confirm('继续新建?')) location.href = nextUrl; else if (aepUrl && aepUrl != '?') location.href = aepUrl.indexOf('rcFrame.aspx') == 0 ? location.href.split('?')[0] + '?' + aepUrl.split('?')[1] : aepUrl;
  }
  // Back to the main screen: the frameset's main frame (reloading the frameset itself would sign out on its unload).
  function handleSaveOut() { if (top.frames['main']) top.frames['main'].location.href = '../main/Framemain.aspx'; else top.location.href = '../main/frameset.aspx'; }
  function OpenPrint(aepUrl, msg, updId, nextUrl) { handleSaveResponse(aepUrl, msg, updId, nextUrl); }
</script>
<script type="text/javascript" src="../Appfunc/links.js"></script></head>
<body>
<form id="form1" runat="server">
  <h3><%= HttpUtility.HtmlEncode(a_sRptName) %></h3>
  <asp:Literal ID="litForm" runat="server" />
  <asp:Button ID="btnSave" runat="server" Text="保存" OnClientClick="return esVerify(this)" />
  <%= litSave %>
</form>
</body></html>
