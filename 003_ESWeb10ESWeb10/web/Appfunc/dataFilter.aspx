<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_dataFilter" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>过滤条件</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="form1" runat="server">
  <asp:Table ID="tabCond" runat="server" CellPadding="3" />
  <input type="button" id="btnOk" runat="server" value="确定" />
  <input type="button" value="取消" onclick="window.close();" />
</form></body></html>
