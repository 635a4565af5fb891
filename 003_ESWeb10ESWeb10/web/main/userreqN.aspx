<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_userreqN" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>申请账号</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
<asp:Panel ID="panInfo" runat="server">
  <p><asp:Label ID="lblInfo" runat="server" /></p>
  <table>
    <tr><td>名</td><td><asp:TextBox ID="txtFName" runat="server" /></td></tr>
    <tr><td>姓</td><td><asp:TextBox ID="txtLName" runat="server" /></td></tr>
    <tr><td>姓名</td><td><asp:TextBox ID="txtName" runat="server" /><asp:RequiredFieldValidator ID="rquName" runat="server" ControlToValidate="txtName" Display="None" /><asp:TextBox ID="txtfuncNameOld" runat="server" style="display:none" /></td></tr>
    <tr><td>登录名</td><td><asp:TextBox ID="txtLogin" runat="server" /><asp:RequiredFieldValidator ID="rquLogin" runat="server" ControlToValidate="txtLogin" Display="None" /></td></tr>
    <tr><td>密码</td><td><asp:TextBox ID="txtPwd" runat="server" TextMode="Password" /></td></tr>
    <tr><td>确认密码</td><td><asp:TextBox ID="txtPwdAgain" runat="server" TextMode="Password" /></td></tr>
    <tr><td>手机</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
    <tr><td>电子邮件</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
    <tr><td>备注</td><td><asp:TextBox ID="txtattribute" runat="server" /></td></tr>
  </table>
  <input type="hidden" id="hidDeptId" runat="server" />
  <asp:Button ID="btnSubmit" runat="server" /> <asp:Button ID="btnReset" runat="server" CausesValidation="false" /> <asp:Button ID="btnBack" runat="server" CausesValidation="false" />
  <asp:ValidationSummary ID="sumInfo" runat="server" />
</asp:Panel>
</form></body></html>
