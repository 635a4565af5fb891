<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysDept" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>部门</title><link rel="stylesheet" href="../css/es.css" />
<script>
// The upper department, picked in sysSelectDepts from the company (department 0) down: the company makes a top one.
function selectDept() { window.open('sysSelectDepts.aspx?noMulti=1&rootDeptId=0&dept=' + document.getElementById('hidSuperId').value, 'depts', 'width=360,height=420'); }
function ReturnSelectDepts(ids, names) { if (ids == '') return; document.getElementById('hidSuperId').value = ids; document.getElementById('txtSuperDept').value = names; }
</script></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtNo" runat="server" />
  <input type="text" id="txtName" runat="server" />
  <input type="text" id="txtSuperDept" runat="server" />
  <input type="button" id="btnSelectDept" runat="server" value="..." onclick="selectDept()" />
  <asp:CheckBox ID="chkOrg" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="确定" />
  <asp:Button ID="btnCancel" runat="server" Text="取消" />
  <input type="hidden" id="hidSuperId" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
</form></body></html>
