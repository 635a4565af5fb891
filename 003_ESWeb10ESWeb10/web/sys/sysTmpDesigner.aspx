<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysTmpDesigner" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>模板设计者</title><link rel="stylesheet" href="../css/es.css" />
<script>
function box(n, col) { return document.getElementById('grd').rows[n].cells[col].getElementsByTagName('input')[0]; }
// A designer holds read, write and map: ticking the designer box ticks the three, and the three make the designer.
function setChk(n) { var d = box(n, 2).checked; for (var c = 3; c <= 5; c++) box(n, c).checked = d; }
function setchkDgnChk(n, col) { box(n, 2).checked = box(n, 3).checked && box(n, 4).checked && box(n, 5).checked; }
</script></head>
<body><form id="Form1" runat="server">
  <select id="selTmpName" runat="server"></select>
  <div id="divList" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" AutoGenerateColumns="false"><Columns><asp:TemplateColumn><ItemTemplate> <asp:Label ID="lblId" runat="server" Text='<%# Eval("userId") %>' /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:Label ID="lblName" runat="server" Text='<%# Eval("dgn") %>' /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkDgn" runat="server" /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkR" runat="server" /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkW" runat="server" /></ItemTemplate></asp:TemplateColumn><asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkMap" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Button ID="btnOk" runat="server" Text="确定" />
  <asp:Button ID="btnCancel" runat="server" Text="取消" />
</form></body></html>
