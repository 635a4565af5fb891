<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.index" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title><%= HttpUtility.HtmlEncode(m_sTitle) %></title><link rel="stylesheet" href="css/es.css" />
<script type="text/javascript">
// Sign-in with a fingerprint: the page sets sFpTemplates and sFpUserIds, and the window matches a press against them.
function OpenFpWindow() { window.open('ESWeb10/matchFp.aspx', 'matchFp', 'toolbar=0,location=0,status=0,menubar=0,scrollbars=0,resizable=0,width=360,height=240'); }
// The code that the sign-in asks for (verifyCodeAtLogin): shown beside its box, a click shows another; checked before the page is sent.
function newVfCode() { var s = document.getElementById('vfCode'); if (s) s.innerText = String(Math.floor(1000 + Math.random() * 9000)); }
function onCheckVfCode() {
  var ok = document.getElementById('txtVerifyCode').value == document.getElementById('vfCode').innerText;
  if (!ok) { alert('验证码不正确。'); newVfCode(); }
  return ok;
}
window.addEventListener('load', newVfCode);
// Mono writes 登录's onclick with its post-back call's quotes unescaped, which cuts that onclick short: the form sent by 登录 checks the code.
document.addEventListener('submit', function (e) { if (e.submitter && e.submitter.id == 'btnSubmit' && document.getElementById('vfCode') && !onCheckVfCode()) e.preventDefault(); });
</script>
</head>
<body class="login">
<form id="form1" runat="server">
<asp:Panel ID="Panel1" runat="server" CssClass="box">
  <h2 title="<%= HttpUtility.HtmlAttributeEncode(sShowInfo) %>"><%= HttpUtility.HtmlEncode(m_sTitle) %></h2>
  <asp:Panel ID="p" runat="server">
  <table>
    <tr id="trDBServer" runat="server"><td>服务器</td><td><asp:TextBox ID="txtServerName" runat="server" /></td></tr>
    <tr id="trDBServer1" runat="server"><td></td><td><asp:RequiredFieldValidator ID="Requiredfieldvalidator1" runat="server" ControlToValidate="txtServerName" ErrorMessage="请输入服务器。" Display="Dynamic" /></td></tr>
    <tr id="trDB" runat="server"><td>账套</td><td><asp:TextBox ID="txtDB" runat="server" /></td></tr>
    <tr id="trDB1" runat="server"><td></td><td><asp:RequiredFieldValidator ID="Requiredfieldvalidator2" runat="server" ControlToValidate="txtDB" ErrorMessage="请输入账套。" Display="Dynamic" /></td></tr>
    <tr><td>用户名</td><td><asp:TextBox ID="txtUid" runat="server" /> <asp:RequiredFieldValidator ID="rfvUid" runat="server" ControlToValidate="txtUid" ErrorMessage="请输入用户名。" Display="Dynamic" /></td></tr>
    <tr><td>密码</td><td><asp:TextBox ID="txtPwd" runat="server" TextMode="Password" /></td></tr>
    <tr id="trChkWorkByReplacer" runat="server"><td></td><td><asp:CheckBox ID="chkWorkByReplacer" runat="server" Text="代理他人工作" /></td></tr>
  </table>
  <asp:Panel ID="pnlVerifyCode" runat="server">验证码 <input type="text" id="txtVerifyCode" /> <b id="vfCode" onclick="newVfCode()"></b></asp:Panel>
  <asp:Panel ID="pnlUseOtpAuth" runat="server"><asp:CheckBox ID="chkOtpAuth" runat="server" Text="动态密码" /> <asp:TextBox ID="txtOtpAuth" runat="server" /></asp:Panel>
  <input type="text" id="txtUidMatchedByFp" runat="server" style="display:none" />
  <input type="submit" id="btnSubmit" runat="server" value="登录" />
  <asp:LinkButton ID="btnPwd" runat="server" CausesValidation="false">忘记密码</asp:LinkButton>
  <a id="re" href="main/userreq.aspx">申请账号</a>
  <div><asp:Label ID="lblStatus" runat="server" CssClass="error" /><asp:Label ID="lblPrompt" runat="server" /></div>
  </asp:Panel>
</asp:Panel>
<asp:Panel ID="pList" runat="server" Visible="false" CssClass="box"><asp:Label ID="lblNotice" runat="server" /><asp:Panel ID="pnlNoticeList" runat="server"><a href="Appfunc/noticeList.aspx" target="_blank">更多</a></asp:Panel></asp:Panel>
</form>
</body>
</html>
