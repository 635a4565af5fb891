<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_saveByXl" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>用 Excel 填写</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <ol><li><asp:Label ID="l1" runat="server" /></li><li><asp:Label ID="l2" runat="server" /></li><li><asp:Label ID="l3" runat="server" /></li>
    <li><asp:Label ID="l4" runat="server" /></li><li><asp:Label ID="l5" runat="server" /></li></ol>
  <asp:LinkButton ID="btnNewFile" runat="server" OnClientClick="return false;" />
  <input type="hidden" id="txtConnId" runat="server" /><input type="hidden" id="txtUserId" runat="server" /><input type="hidden" id="hidK" runat="server" />
  <input type="hidden" id="hidBookXml" runat="server" /><input type="hidden" id="hidFsXml0" runat="server" /><input type="hidden" id="hidFsXml" runat="server" />
  <input type="hidden" id="hidUrl1" runat="server" />
</form></body></html>
