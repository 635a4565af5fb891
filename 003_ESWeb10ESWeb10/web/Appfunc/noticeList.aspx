<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_noticeList" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>公告</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="form1" runat="server">
  <asp:Panel ID="pList" runat="server" Visible="false"><asp:Label ID="lblNotice" runat="server" /></asp:Panel>
  <asp:Panel ID="pnlNoticeList" runat="server">没有公告。</asp:Panel>
</form></body></html>
