<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_downLoadXL" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>下载</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server"><asp:Label ID="l1" runat="server" /> <a href="ShowRt.aspx">模板</a></form></body></html>
