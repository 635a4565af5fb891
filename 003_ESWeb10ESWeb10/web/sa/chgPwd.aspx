<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sa_chgPwd" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>修改密码</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:Label ID="lbl" runat="server" CssClass="error" /><asp:Label ID="lblCannotchgPwd" runat="server" CssClass="error" />
  <table id="t" runat="server">
    <tr><td>原密码</td><td><asp:TextBox ID="txtOldPwd" runat="server" TextMode="Password" /></td></tr>
    <tr><td>新密码</td><td><asp:TextBox ID="txtNewPwd" runat="server" TextMode="Password" /></td></tr>
    <tr><td>确认新密码</td><td><asp:TextBox ID="txtNewPwd1" runat="server" TextMode="Password" /></td></tr>
    <tr><td></td><td><input type="submit" id="btnOk" runat="server" value="确定" /></td></tr>
  </table>
  <asp:Label ID="lblStatus" runat="server" />
</form></body></html>
