<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysRoleUser" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>角色用户</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtName" runat="server" />
  <div id="lblCount" runat="server"></div>
  <asp:CheckBox ID="chkAll" runat="server" />
  <div id="divUsers" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" ><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Button ID="btnOk" runat="server" Text="确定" />
  <asp:Button ID="btnCancel" runat="server" Text="取消" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="hidden" id="hidBuiltIn" runat="server" />
  <input type="hidden" id="hidAclUsers" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
</form></body></html>
