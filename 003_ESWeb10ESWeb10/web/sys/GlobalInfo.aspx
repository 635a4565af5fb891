<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.GlobalInfo" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>单位信息</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <table id="t" runat="server"><tr>
    <td id="tdTab1" runat="server" onclick="document.getElementById('tab1').style.display='';document.getElementById('tab2').style.display='none'">单位</td>
    <td id="tdTab2" runat="server" onclick="document.getElementById('tab2').style.display='';document.getElementById('tab1').style.display='none'">银行与税务</td>
  </tr></table>
  <div id="tab1" runat="server">
    名称 <input type="text" id="txtName" runat="server" /><br />地址 <input type="text" id="txtAddress" runat="server" /><br />
    邮编 <input type="text" id="txtCode" runat="server" /><br />电话 <input type="text" id="txtPhone" runat="server" /><br />
    传真 <input type="text" id="txtFax" runat="server" /><br />电子邮件 <input type="text" id="txtEmail" runat="server" /><br />
    网址 <input type="text" id="txtWeb" runat="server" />
  </div>
  <div id="tab2" runat="server">
    开户银行 <input type="text" id="txtBank" runat="server" /><br />银行账号 <input type="text" id="txtBankAccount" runat="server" /><br />
    税号 <input type="text" id="txtTax" runat="server" /><br />法人 <input type="text" id="txtJPerson" runat="server" /><br />
    结账日 <select id="selDay" runat="server"></select> 时 <select id="selTime" runat="server"></select>
  </div>
  <asp:Button ID="btnOk" runat="server" Text="确定" />
</form></body></html>
