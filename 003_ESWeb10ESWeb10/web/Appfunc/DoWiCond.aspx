<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_DoWiCond" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>已办工作的条件</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <table id="Table1" runat="server">
    <tr><td><asp:RadioButton ID="rboAll" runat="server" GroupName="cond" Text="全部" /></td></tr>
    <tr><td><asp:RadioButton ID="rboCond" runat="server" GroupName="cond" Text="完成日期从" />
      <asp:TextBox ID="txtStartDate" runat="server" /><asp:Image ID="imgStart" runat="server" ImageUrl="../images/date.ico" />
      到 <asp:TextBox ID="txtEndDate" runat="server" /><asp:Image ID="imgEnd" runat="server" ImageUrl="../images/date.ico" /></td></tr>
  </table>
  <asp:Button ID="btnQry" runat="server" Text="查询" />
</form>
<script type="text/javascript">
  // 完成日期从 enables the date boxes (the page disables them while 全部 is chosen), 全部 disables them.
  document.getElementById('rboAll').onclick = document.getElementById('rboCond').onclick = function () {
    var on = document.getElementById('rboCond').checked;
    document.getElementById('txtStartDate').disabled = document.getElementById('txtEndDate').disabled = !on;
  };
</script></body></html>
