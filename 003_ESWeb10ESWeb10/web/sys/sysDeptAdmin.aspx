<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysDeptAdmin" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>部门管理员</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtName" runat="server" />
  <div id="divRoles" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" ><Columns><asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chk" runat="server" /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:Label ID="lblName" runat="server" Text='<%# Eval("name") %>' /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Button ID="btnOk" runat="server" Text="确定" />
  <asp:Button ID="btnCancel" runat="server" Text="取消" />
</form></body></html>
