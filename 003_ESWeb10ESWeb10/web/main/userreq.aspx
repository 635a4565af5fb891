<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_userreq" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>申请账号</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// The department of an account of the company, picked in sysSelectDepts (one department).
function ReturnSelectDepts(ids, names) { document.getElementById('hidDeptId').value = ids; document.getElementById('txtDept').value = names; }
</script></head>
<body><form id="Form1" runat="server">
<asp:Panel ID="panInfo" runat="server">
  <p><asp:Label ID="lblInfo" runat="server" /></p>
  <asp:RadioButton ID="rdoOuter" runat="server" GroupName="kind" AutoPostBack="true" Checked="true" /> <asp:RadioButton ID="rdoInner" runat="server" GroupName="kind" AutoPostBack="true" />
  <table>
    <tr><td>姓名</td><td><asp:TextBox ID="txtName" runat="server" /><asp:RequiredFieldValidator ID="rquName" runat="server" ControlToValidate="txtName" Display="None" /><asp:TextBox ID="txtfuncNameOld" runat="server" style="display:none" /></td></tr>
    <tr><td>登录名</td><td><asp:TextBox ID="txtLogin" runat="server" /><asp:RequiredFieldValidator ID="rquLogin" runat="server" ControlToValidate="txtLogin" Display="None" /></td></tr>
    <tr><td>密码</td><td><asp:TextBox ID="txtPwd" runat="server" TextMode="Password" /></td></tr>
    <tr id="tCom" runat="server"><td>单位</td><td><asp:TextBox ID="txtCompany" runat="server" /><asp:RequiredFieldValidator ID="rquCom" runat="server" ControlToValidate="txtCompany" Display="None" /></td></tr>
    <tr id="tAddr" runat="server"><td>地址</td><td><asp:TextBox ID="txtAddress" runat="server" /><asp:RequiredFieldValidator ID="rquAddr" runat="server" ControlToValidate="txtAddress" Display="None" /></td></tr>
    <tr id="tZipCode" runat="server"><td>邮编</td><td><asp:TextBox ID="txtZipcode" runat="server" /></td></tr>
    <tr id="tTele" runat="server"><td>电话</td><td><asp:TextBox ID="txtTelePhone" runat="server" /><asp:RequiredFieldValidator ID="rquTele" runat="server" ControlToValidate="txtTelePhone" Display="None" /></td></tr>
    <tr id="tDept" runat="server"><td>部门</td><td><asp:TextBox ID="txtDept" runat="server" /><input type="button" id="btnSelDept" runat="server" value="..." onclick="window.open('../sys/sysSelectDepts.aspx?noMulti=1', 'depts', 'width=360,height=420')" /><asp:RequiredFieldValidator ID="rquDept" runat="server" ControlToValidate="txtDept" Display="None" /></td></tr>
    <tr><td>手机</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
    <tr><td>电子邮件</td><td><asp:TextBox ID="txtEmail" runat="server" /><asp:RequiredFieldValidator ID="rquEmail" runat="server" ControlToValidate="txtEmail" Display="None" /><asp:RegularExpressionValidator ID="rguEmail" runat="server" ControlToValidate="txtEmail" ValidationExpression="[^@\s]+@[^@\s]+" Display="None" /></td></tr>
    <tr><td>备注</td><td><asp:TextBox ID="txtattribute" runat="server" /></td></tr>
  </table>
  <input type="hidden" id="hidDeptId" runat="server" />
  <asp:Button ID="btnSubmit" runat="server" /> <asp:Button ID="btnReset" runat="server" CausesValidation="false" /> <asp:Button ID="btnBack" runat="server" CausesValidation="false" />
  <asp:ValidationSummary ID="sumInfo" runat="server" />
</asp:Panel>
</form></body></html>
