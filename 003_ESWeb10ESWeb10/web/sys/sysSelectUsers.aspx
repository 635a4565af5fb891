<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysSelectUsers" %>
<%@ Register TagPrefix="et" Namespace="ESWeb10" Assembly="ESWeb10" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择用户</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <et:TreeViewEx ID="tvTreeView" runat="server" />
  <div id="divUsers" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" ><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:TextBox ID="txtNames" runat="server" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidNames" runat="server" />
  <input type="hidden" id="hidDNames" runat="server" />
  <input type="hidden" id="hidLogin" runat="server" />
  <input type="hidden" id="hidrootDeptId" runat="server" />
  <input type="hidden" id="hidbuiltInIds" runat="server" />
  <input type="hidden" id="hidInfo" runat="server" />
  <input type="hidden" id="hidDeptIds" runat="server" />
</form></body></html>
