<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.AgentSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>代理设置</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <table id="tb_set" runat="server">
    <tr><td>部门</td><td><asp:TextBox ID="tb_deptN" runat="server" /><asp:TextBox ID="tb_deptId" runat="server" style="display:none" /></td></tr>
    <tr><td>代理人</td><td><asp:TextBox ID="tb_agentN" runat="server" /><asp:TextBox ID="tb_agentId" runat="server" style="display:none" /> <asp:LinkButton ID="btnAddUser" runat="server">选择</asp:LinkButton></td></tr>
    <tr><td>流程模板</td><td><asp:TextBox ID="tb_Tmps" runat="server" /><asp:TextBox ID="tb_TmpsId" runat="server" style="display:none" /> <asp:LinkButton ID="btnAddTmps" runat="server">选择</asp:LinkButton></td></tr>
    <tr><td></td><td><input type="button" id="btnAdd" runat="server" value="添加" /></td></tr>
  </table>
  <div id="divAgents" runat="server"></div>
  <div>开始 <asp:TextBox ID="txtBeginDate" runat="server" /><img id="CalendarBegin" runat="server" alt="" />
    <input type="radio" id="rdoNoDate" name="rdoDate" runat="server" />不限期
    <input type="radio" id="rdoAuto" name="rdoDate" runat="server" />到 <asp:TextBox ID="txtEndDate" runat="server" /><img id="CalendarEnd" runat="server" alt="" /></div>
  <input type="hidden" id="hidIds" runat="server" /><input type="hidden" id="hidNames" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" /><input type="hidden" id="hidDeptNames" runat="server" />
  <input type="hidden" id="hidTmpIds" runat="server" /><input type="hidden" id="hidTmps" runat="server" />
  <input type="hidden" id="hidSphere" runat="server" /><input type="hidden" id="hidAllTmpIds" runat="server" />
  <asp:Button ID="btn_save" runat="server" Text="保存" /> <asp:Button ID="tbn_revoke" runat="server" Text="撤消代理" />
</form></body></html>
