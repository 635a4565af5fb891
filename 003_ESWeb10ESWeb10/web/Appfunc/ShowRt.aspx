<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowRt" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择模板</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">function doCancel() { window.close(); }</script></head>
<body><form id="Form1" runat="server">
  模板 <asp:TextBox ID="txtTname" runat="server" /><input type="hidden" id="txtTid" runat="server" />
  <asp:TreeView ID="tvTreeView" runat="server" />
</form></body></html>
